' Five shared writers turn a collection of in-tray records into one XML report. The collections
' hold transhipment update permits, certificate-of-origin approvals, fee messages, error messages
' or rejection messages, and the report is saved as InTrayReport.xml in the folder from
' CalnoRixRegReader.getDatabaseDirectory. Each writer opens a SqlConnection from
' CalnoRixRegReader.getConnString, writes the XML declaration and the InTrayReports root, then
' appends one TradeNetMessage element per record while stepping the caller's progress bar. It then
' replaces the file, and its Finally block closes the connection. Every record carries the same
' core elements from JobNumber to MessageReferences, with FeeAmount, FeeCurrency and FeeDate added
' only by the fee writer. Free-text fields go through a five-step entity escape, other values are
' appended as they are, and all writers share one output path, so each call replaces the last
' report.
Imports System.Data.SqlClient
Imports System.Text
Imports System.IO
Imports System.Windows.Forms
Imports CalnoRix.Utilities
Imports TradEPermit.UC

Partial Public Class GeneralReportXml
    'In Tray Reports 17 Start
    Public Shared Sub writeInTrayTNPUPT(ByVal objTranshipmentMovementUpdatePermits As TranshipmentMovementUpdatePermits, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, ByVal dteDateFrom As Date, ByVal dteDateTo As Date, ByRef objProgressbar As System.Windows.Forms.ToolStripProgressBar)
        ' Writes the transhipment movement update permits to InTrayReport.xml in the database
        ' directory, one TradeNetMessage element per permit in collection order. The connection
        ' string and the report folder both come from CalnoRixRegReader.
        Dim builder As New StringBuilder
        Dim strSQL As String
        Dim strConn As String

        strSQL = ""
        Dim intCountRecord As Integer = 0
        Dim query As New StringBuilder
        Dim strAND As String
        Dim strReceiver As String = ""
        ' The connection string comes from CalnoRixRegReader with the arguments "SQLEXPRESS" and
        ' an empty string, the same call every writer in this class makes.
        strConn = CalnoRixRegReader.getConnString("SQLEXPRESS", "")
        Dim Connection As New SqlConnection(strConn)
        Dim cmd As New SqlCommand
        Try


            ' Opening happens before any XML is built, so if the database cannot be reached the
            ' method throws here and an existing InTrayReport.xml is left as it was.
            Connection.Open()
            cmd.Connection = Connection
            cmd.CommandTimeout = 120                        'Extend timeout 120 seconds


            ' The declaration names UTF-8, which matches the default encoding of the StreamWriter
            ' used below (UTF-8 without a byte order mark).
            builder.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            builder.Append("<InTrayReports>")

            Dim strValueToCheck As String

            ' The bar's Maximum equals the record count, so one PerformStep per record fills it
            ' when Step is 1. With an empty collection Maximum becomes 0, the loop never runs, and
            ' the file holds only the declaration and an empty InTrayReports element.
            objProgressbar.Maximum = objTranshipmentMovementUpdatePermits.Count
            ' Records are written in the collection's enumeration order, one TradeNetMessage
            ' element each, with no sorting or filtering.
            For Each objTranshipmentMovementUpdatePermit As TranshipmentMovementUpdatePermit In objTranshipmentMovementUpdatePermits
                intCountRecord = intCountRecord + 1

                Dim strUpdateIndicator As String = ""
                Dim strStatus As String = ""
                ' Every transhipment update permit is reported as Approved; the status does not
                ' depend on any field of the record.
                strStatus = "Approved"
                strUpdateIndicator = objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.UpdateIndicatorCode
                ' Known three-letter codes become readable labels, for example "PRG" becomes
                ' "Partial Refund (General)". Any other code matches no Case and is written
                ' unchanged, so "XYZ" stays "XYZ".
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

                'Message
                builder.Append("<TradeNetMessage>")

                'Get Job Number, User ID and Message Type
                Builder.Append("<JobNumber>" & objTranshipmentMovementUpdatePermit.HeaderJobNumber & "</JobNumber>")

                ' Ampersands are escaped before the other four characters so the entities added
                ' afterwards are not escaped again. Example: "A<B" becomes "A&lt;B"; escaping "&"
                ' last would turn that into "A&amp;lt;B". Every escaped field in this file follows
                ' the same order.
                strValueToCheck = objTranshipmentMovementUpdatePermit.HeaderUserID.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                ' The value was already trimmed before escaping, and escaping adds no whitespace,
                ' so this second Trim leaves it unchanged.
                Builder.Append("<UserID>" & strValueToCheck.Trim() & "</UserID>")

                strValueToCheck = objTranshipmentMovementUpdatePermit.HeaderMessageType.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<MessageType>" & strValueToCheck.Trim() & "</MessageType>")

                strValueToCheck = objTranshipmentMovementUpdatePermit.HeaderDeclarationType.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<DeclarationType>" & strValueToCheck.Trim() & "</DeclarationType>")

                ' The update indicator is not entity-escaped. The six mapped labels contain none
                ' of the five escaped characters, but an unmapped code is written exactly as
                ' received.
                builder.Append("<UpdateIndicator>" & strUpdateIndicator.Trim() & "</UpdateIndicator>")
                ' Approval date, permit number and job number are concatenated as they are, so
                ' their text is whatever the properties convert to with no escaping.
                builder.Append("<ApprovalDate>" & objTranshipmentMovementUpdatePermit.HeaderApprovalDate & "</ApprovalDate>")
                Builder.Append("<PermitNo>" & objTranshipmentMovementUpdatePermit.HeaderPermitNumber & "</PermitNo>")
                Builder.Append("<Status>" & strStatus.Trim() & "</Status>")

                ' The received date comes from the TradeNetMessage of the linked
                ' TranshipmentMovement, not from the update permit itself.
                Builder.Append("<DateReceived>" & objTranshipmentMovementUpdatePermit.TranshipmentMovement.TradeNetMessage.DateReceived & "</DateReceived>")

                ' The importer name is read from the update permit's own header. The transport,
                ' vessel and exporter fields that follow come from the linked
                ' TranshipmentMovement.
                strValueToCheck = objTranshipmentMovementUpdatePermit.HeaderImporterName.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<Importer>" & strValueToCheck.Trim() & "</Importer>")

                ' Example of the shared escape: "M&M <Lines>" becomes "M&amp;M &lt;Lines&gt;".
                ' Quote and apostrophe entities are not required in element text, but they are
                ' valid there and decode back to the same characters.
                strValueToCheck = objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<InMAWBOUCRBLNumber>" & strValueToCheck & "</InMAWBOUCRBLNumber>")

                strValueToCheck = objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<InHAWBHUCRHBLNumber>" & strValueToCheck & "</InHAWBHUCRHBLNumber>")

                strValueToCheck = objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderInVesselName.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<InVesselFlight>" & strValueToCheck & "</InVesselFlight>")

                strValueToCheck = objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderExporterName.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<Exporter>" & strValueToCheck & "</Exporter>")

                strValueToCheck = objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<OutMAWBOUCRBLNumber>" & strValueToCheck & "</OutMAWBOUCRBLNumber>")

                strValueToCheck = objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<OutHAWBHUCRHBLNumber>" & strValueToCheck & "</OutHAWBHUCRHBLNumber>")

                strValueToCheck = objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderOutVesselName.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<OutVesselFlight>" & strValueToCheck & "</OutVesselFlight>")

                ' The message reference is appended without escaping, unlike the transport fields
                ' above it.
                Builder.Append("<MessageReferences>" & objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderMessageReference & "</MessageReferences>")


                builder.Append("</TradeNetMessage>")
                ' PerformStep advances the bar by its Step property, which this method never sets.
                ' The bar's Value stops at Maximum however many steps run.
                objProgressbar.PerformStep()
            Next

            builder.Append("</InTrayReports>")
            ' Every writer in this class targets this same path, so each report replaces the file
            ' written by the previous call to any of them.
            Dim fileToSave = CalnoRixRegReader.getDatabaseDirectory & "InTrayReport.xml"
            ' Deleting first means the new report never inherits content from an earlier, longer
            ' file.
            If File.Exists(fileToSave) Then File.Delete(fileToSave)
            Dim writer As New IO.StreamWriter(fileToSave)
            ' The builder's whole text is written in one call, so the file only gains content once
            ' all records have been formatted.
            writer.Write(builder)
            writer.Close()
        Catch ex As Exception
            ' Any failure in opening, formatting or writing reaches the caller. Because the file
            ' is written last, a failure inside the loop leaves the previous report in place.
            Throw ex
        Finally
            ' Closing in Finally releases the connection on both the success and the failure path.
            Connection.Close()
            ' The collection parameter is ByVal, so clearing it affects only this method's copy;
            ' the caller's reference is unchanged.
            objTranshipmentMovementUpdatePermits = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Writes certificate-of-origin approvals in the same record layout as the transhipment writer,
    ''' leaving the update indicator empty.
    ''' </summary>
    Public Shared Sub writeInTrayCOODCI(ByVal objCertificateOfOriginApprovals As CertificateOfOriginApprovals, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, ByVal dteDateFrom As Date, ByVal dteDateTo As Date, ByRef objProgressbar As System.Windows.Forms.ToolStripProgressBar)
        Dim builder As New StringBuilder
        Dim strSQL As String
        Dim strConn As String

        strSQL = ""
        Dim intCountRecord As Integer = 0
        Dim query As New StringBuilder
        Dim strAND As String
        Dim strStatus As String = ""
        Dim strReceiver As String = ""
        strConn = CalnoRixRegReader.getConnString("SQLEXPRESS", "")
        Dim Connection As New SqlConnection(strConn)
        Dim cmd As New SqlCommand
        Try


            Connection.Open()
            cmd.Connection = Connection
            cmd.CommandTimeout = 120                        'Extend timeout 120 seconds


            builder.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            builder.Append("<InTrayReports>")

            Dim strValueToCheck As String

            ' Status is set once before the loop, because every approval in this report carries
            ' the same Approved status.
            strStatus = "Approved"
            objProgressbar.Maximum = objCertificateOfOriginApprovals.Count
            ' The progress bar Maximum above was set from this collection's Count, so each
            ' iteration accounts for one step.
            For Each objCertificateOfOriginApproval As CertificateOfOriginApproval In objCertificateOfOriginApprovals
                intCountRecord = intCountRecord + 1

                'Message
                builder.Append("<TradeNetMessage>")

                'Get Job Number, User ID and Message Type
                Builder.Append("<JobNumber>" & objCertificateOfOriginApproval.HeaderJobNumber & "</JobNumber>")

                ' The same five replacements as in the transhipment writer, with the ampersand
                ' replaced first.
                strValueToCheck = objCertificateOfOriginApproval.HeaderUserID.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<UserID>" & strValueToCheck.Trim() & "</UserID>")

                strValueToCheck = objCertificateOfOriginApproval.HeaderMessageType.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<MessageType>" & strValueToCheck.Trim() & "</MessageType>")

                strValueToCheck = objCertificateOfOriginApproval.HeaderDeclarationType.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<DeclarationType>" & strValueToCheck.Trim() & "</DeclarationType>")

                ' Certificate approvals have no update indicator, but the empty element keeps each
                ' record's element list identical to the transhipment report.
                builder.Append("<UpdateIndicator></UpdateIndicator>")
                builder.Append("<ApprovalDate>" & objCertificateOfOriginApproval.HeaderApprovalDate & "</ApprovalDate>")
                Builder.Append("<PermitNo>" & objCertificateOfOriginApproval.HeaderPermitNumber & "</PermitNo>")
                Builder.Append("<Status>" & strStatus.Trim() & "</Status>")

                ' The received date comes from the TradeNetMessage of the approval's linked
                ' CertificateOfOrigin.
                Builder.Append("<DateReceived>" & objCertificateOfOriginApproval.CertificateOfOrigin.TradeNetMessage.DateReceived & "</DateReceived>")

                strValueToCheck = objCertificateOfOriginApproval.HeaderImporterName.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<Importer>" & strValueToCheck.Trim() & "</Importer>")

                ' Unlike the transhipment writer, the transport fields are read directly from the
                ' approval's own header rather than from a linked movement.
                strValueToCheck = objCertificateOfOriginApproval.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<InMAWBOUCRBLNumber>" & strValueToCheck & "</InMAWBOUCRBLNumber>")

                strValueToCheck = objCertificateOfOriginApproval.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<InHAWBHUCRHBLNumber>" & strValueToCheck & "</InHAWBHUCRHBLNumber>")

                strValueToCheck = objCertificateOfOriginApproval.HeaderInVesselName.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<InVesselFlight>" & strValueToCheck & "</InVesselFlight>")

                strValueToCheck = objCertificateOfOriginApproval.HeaderExporterName.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<Exporter>" & strValueToCheck & "</Exporter>")

                strValueToCheck = objCertificateOfOriginApproval.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<OutMAWBOUCRBLNumber>" & strValueToCheck & "</OutMAWBOUCRBLNumber>")

                strValueToCheck = objCertificateOfOriginApproval.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<OutHAWBHUCRHBLNumber>" & strValueToCheck & "</OutHAWBHUCRHBLNumber>")

                strValueToCheck = objCertificateOfOriginApproval.HeaderOutVesselName.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<OutVesselFlight>" & strValueToCheck & "</OutVesselFlight>")

                ' As in the other writers, the message reference is written without escaping.
                Builder.Append("<MessageReferences>" & objCertificateOfOriginApproval.HeaderMessageReference & "</MessageReferences>")

                builder.Append("</TradeNetMessage>")
                objProgressbar.PerformStep()
            Next

            builder.Append("</InTrayReports>")
            ' This is the same shared output file, so the certificate report replaces any other
            ' in-tray report already saved there.
            Dim fileToSave = CalnoRixRegReader.getDatabaseDirectory & "InTrayReport.xml"
            If File.Exists(fileToSave) Then File.Delete(fileToSave)
            Dim writer As New IO.StreamWriter(fileToSave)
            writer.Write(builder)
            writer.Close()
        Catch ex As Exception
            Throw ex
        Finally
            Connection.Close()
            ' Clearing the ByVal parameter does not release the caller's collection.
            objCertificateOfOriginApprovals = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Writes fee messages. They have job, user, permit and fee data, but no trade parties or
    ''' transport details.
    ''' </summary>
    Public Shared Sub writeInTrayFEEMSG(ByVal objFeeMessages As FeeMessages, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, ByVal dteDateFrom As Date, ByVal dteDateTo As Date, ByRef objProgressbar As System.Windows.Forms.ToolStripProgressBar)
        Dim builder As New StringBuilder
        Dim strSQL As String
        Dim strConn As String

        strSQL = ""
        Dim intCountRecord As Integer = 0
        Dim query As New StringBuilder
        Dim strAND As String
        Dim strStatus As String = ""
        Dim strReceiver As String = ""
        strConn = CalnoRixRegReader.getConnString("SQLEXPRESS", "")
        Dim Connection As New SqlConnection(strConn)
        Dim cmd As New SqlCommand
        Try


            Connection.Open()
            cmd.Connection = Connection
            cmd.CommandTimeout = 120                        'Extend timeout 120 seconds


            builder.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            builder.Append("<InTrayReports>")

            Dim strValueToCheck As String

            ' Fee messages are always reported as Approved.
            strStatus = "Approved"
            objProgressbar.Maximum = objFeeMessages.Count
            For Each objFeeMessage As FeeMessage In objFeeMessages
                intCountRecord = intCountRecord + 1

                'Message
                builder.Append("<TradeNetMessage>")

                'Get Job Number, User ID and Message Type
                Builder.Append("<JobNumber>" & objFeeMessage.HeaderJobNumber & "</JobNumber>")

                strValueToCheck = objFeeMessage.HeaderUserID.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<UserID>" & strValueToCheck.Trim() & "</UserID>")

                strValueToCheck = objFeeMessage.HeaderMessageType.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<MessageType>" & strValueToCheck.Trim() & "</MessageType>")

                ' Fee messages carry neither a declaration type nor an update indicator, so both
                ' elements are written empty to keep the shared record layout.
                builder.Append("<DeclarationType></DeclarationType>")
                builder.Append("<UpdateIndicator></UpdateIndicator>")
                ' The approval date is taken from the linked Permit's PermitApprovalDateTime
                ' rather than from a header field of the fee message.
                builder.Append("<ApprovalDate>" & objFeeMessage.Permit.PermitApprovalDateTime & "</ApprovalDate>")
                ' As in the other in-tray reports, the permit element here is named PermitNo.
                Builder.Append("<PermitNo>" & objFeeMessage.HeaderPermitNumber & "</PermitNo>")
                Builder.Append("<Status>" & strStatus.Trim() & "</Status>")

                ' DateReceived is filled from the permit's PermitApprovalDate, not from a received
                ' timestamp, so this column shows the permit approval date in fee reports.
                Builder.Append("<DateReceived>" & objFeeMessage.Permit.PermitApprovalDate & "</DateReceived>")

                ' The three fee elements appear only in this report and sit between DateReceived
                ' and Importer. They are written without escaping.
                Builder.Append("<FeeAmount>" & objFeeMessage.HeaderFeeAmount & "</FeeAmount>")
                Builder.Append("<FeeCurrency>" & objFeeMessage.HeaderFeeCurrency & "</FeeCurrency>")
                Builder.Append("<FeeDate>" & objFeeMessage.HeaderFeeDate & "</FeeDate>")


                ' The party, transport and reference elements are always empty here, so every fee
                ' record lists the same element names as the other reports.
                Builder.Append("<Importer></Importer>")

                Builder.Append("<InMAWBOUCRBLNumber></InMAWBOUCRBLNumber>")

                Builder.Append("<InHAWBHUCRHBLNumber></InHAWBHUCRHBLNumber>")

                Builder.Append("<InVesselFlight></InVesselFlight>")

                Builder.Append("<Exporter></Exporter>")

                Builder.Append("<OutMAWBOUCRBLNumber></OutMAWBOUCRBLNumber>")

                Builder.Append("<OutHAWBHUCRHBLNumber></OutHAWBHUCRHBLNumber>")

                Builder.Append("<OutVesselFlight></OutVesselFlight>")

                Builder.Append("<MessageReferences></MessageReferences>")

                builder.Append("</TradeNetMessage>")
                ' One step per fee message, the same stepping rule as the other writers.
                objProgressbar.PerformStep()
            Next

            builder.Append("</InTrayReports>")
            ' This is the same shared output path, so the fee report overwrites any previous
            ' in-tray report.
            Dim fileToSave = CalnoRixRegReader.getDatabaseDirectory & "InTrayReport.xml"
            If File.Exists(fileToSave) Then File.Delete(fileToSave)
            Dim writer As New IO.StreamWriter(fileToSave)
            writer.Write(builder)
            writer.Close()
        Catch ex As Exception
            Throw ex
        Finally
            Connection.Close()
            ' Clearing the ByVal parameter does not release the caller's collection.
            objFeeMessages = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Writes error messages, keeping only job, user, message type, status and received date, with
    ''' every other element empty.
    ''' </summary>
    Public Shared Sub writeInTrayERRORM(ByVal objErrorMessages As ErrorMessages, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, ByVal dteDateFrom As Date, ByVal dteDateTo As Date, ByRef objProgressbar As System.Windows.Forms.ToolStripProgressBar)
        Dim builder As New StringBuilder
        Dim strSQL As String
        Dim strConn As String

        strSQL = ""
        Dim intCountRecord As Integer = 0
        Dim query As New StringBuilder
        Dim strAND As String
        Dim strValueToCheck As String = ""
        Dim strStatus As String = ""
        Dim strReceiver As String = ""
        strConn = CalnoRixRegReader.getConnString("SQLEXPRESS", "")
        Dim Connection As New SqlConnection(strConn)
        Dim cmd As New SqlCommand
        Try
            Connection.Open()
            cmd.Connection = Connection
            cmd.CommandTimeout = 120                        'Extend timeout 120 seconds

            ' The status text for every error record is the literal "ERRORM" rather than a word
            ' such as Approved or Rejected.
            strStatus = "ERRORM"
            ' Here the progress bar is sized before the XML root is started. The order makes no
            ' difference to the output.
            objProgressbar.Maximum = objErrorMessages.Count
            builder.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            builder.Append("<InTrayReports>")

            For Each objErrorMessage As ErrorMessage In objErrorMessages
                intCountRecord = intCountRecord + 1

                'Message
                builder.Append("<TradeNetMessage>")

                'Get Job Number, User ID and Message Type
                Builder.Append("<JobNumber>" & objErrorMessage.HeaderJobNumber & "</JobNumber>")

                ' The same five-step escape as the other writers, with the ampersand replaced
                ' first.
                strValueToCheck = objErrorMessage.HeaderUserID.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<UserID>" & strValueToCheck.Trim() & "</UserID>")

                strValueToCheck = objErrorMessage.HeaderMessageType.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<MessageType>" & strValueToCheck.Trim() & "</MessageType>")

                builder.Append("<DeclarationType></DeclarationType>")
                builder.Append("<UpdateIndicator></UpdateIndicator>")
                ' Error messages have no approval date or permit number, so both elements are left
                ' empty.
                builder.Append("<ApprovalDate></ApprovalDate>")
                Builder.Append("<PermitNo></PermitNo>")
                Builder.Append("<Status>" & strStatus.Trim() & "</Status>")

                ' The received date is read from the error message's own TradeNetMessage.
                Builder.Append("<DateReceived>" & objErrorMessage.TradeNetMessage.DateReceived & "</DateReceived>")

                ' The remaining elements are always empty but still present, so the record layout
                ' matches the other in-tray reports.
                Builder.Append("<Importer></Importer>")

                Builder.Append("<InMAWBOUCRBLNumber></InMAWBOUCRBLNumber>")

                Builder.Append("<InHAWBHUCRHBLNumber></InHAWBHUCRHBLNumber>")

                Builder.Append("<InVesselFlight></InVesselFlight>")

                Builder.Append("<Exporter></Exporter>")

                Builder.Append("<OutMAWBOUCRBLNumber></OutMAWBOUCRBLNumber>")

                Builder.Append("<OutHAWBHUCRHBLNumber></OutHAWBHUCRHBLNumber>")

                Builder.Append("<OutVesselFlight></OutVesselFlight>")

                Builder.Append("<MessageReferences></MessageReferences>")

                builder.Append("</TradeNetMessage>")
                ' Each PerformStep advances the bar by the Step value the caller configured.
                objProgressbar.PerformStep()
            Next

            builder.Append("</InTrayReports>")
            ' This is the same shared file again, so writing error messages replaces the previous
            ' in-tray report.
            Dim fileToSave = CalnoRixRegReader.getDatabaseDirectory & "InTrayReport.xml"
            If File.Exists(fileToSave) Then File.Delete(fileToSave)
            Dim writer As New IO.StreamWriter(fileToSave)
            writer.Write(builder)
            writer.Close()
        Catch ex As Exception
            Throw ex
        Finally
            Connection.Close()
            ' Clearing the ByVal parameter does not release the caller's collection.
            objErrorMessages = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Writes rejection messages in the same reduced layout as the error report, with the status
    ''' Rejected.
    ''' </summary>
    Public Shared Sub writeInTraySTATUSR(ByVal objRejectionMessages As RejectionMessages, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, ByVal dteDateFrom As Date, ByVal dteDateTo As Date, ByRef objProgressbar As System.Windows.Forms.ToolStripProgressBar)
        Dim builder As New StringBuilder
        Dim strSQL As String
        Dim strConn As String

        strSQL = ""
        Dim intCountRecord As Integer = 0
        Dim query As New StringBuilder
        Dim strAND As String
        Dim strStatus As String
        Dim strReceiver As String = ""
        strConn = CalnoRixRegReader.getConnString("SQLEXPRESS", "")
        Dim Connection As New SqlConnection(strConn)
        Dim cmd As New SqlCommand
        Try


            Connection.Open()
            cmd.Connection = Connection
            cmd.CommandTimeout = 120                        'Extend timeout 120 seconds


            builder.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            builder.Append("<InTrayReports>")

            Dim strValueToCheck As String

            ' Every rejection message is reported as Rejected; the status is fixed before the
            ' loop.
            strStatus = "Rejected"
            objProgressbar.Maximum = objRejectionMessages.Count
            For Each objRejectionMessage As RejectionMessage In objRejectionMessages
                intCountRecord = intCountRecord + 1

                'Message
                builder.Append("<TradeNetMessage>")

                'Get Job Number, User ID and Message Type
                Builder.Append("<JobNumber>" & objRejectionMessage.HeaderJobNumber & "</JobNumber>")

                ' User ID and message type are the only escaped fields in this report; the job
                ' number above is appended as it is.
                strValueToCheck = objRejectionMessage.HeaderUserID.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<UserID>" & strValueToCheck.Trim() & "</UserID>")

                strValueToCheck = objRejectionMessage.HeaderMessageType.Replace("&", "&amp;").Trim()
                strValueToCheck = strValueToCheck.Replace("""", "&quot;")
                strValueToCheck = strValueToCheck.Replace("'", "&apos;")
                strValueToCheck = strValueToCheck.Replace("<", "&lt;")
                strValueToCheck = strValueToCheck.Replace(">", "&gt;")
                Builder.Append("<MessageType>" & strValueToCheck.Trim() & "</MessageType>")

                builder.Append("<DeclarationType></DeclarationType>")
                builder.Append("<UpdateIndicator></UpdateIndicator>")
                ' Rejections carry no approval date or permit number, so these elements are
                ' written empty.
                builder.Append("<ApprovalDate></ApprovalDate>")
                Builder.Append("<PermitNo></PermitNo>")
                Builder.Append("<Status>" & strStatus.Trim() & "</Status>")

                ' The received date comes from the rejection message's own TradeNetMessage.
                Builder.Append("<DateReceived>" & objRejectionMessage.TradeNetMessage.DateReceived & "</DateReceived>")

                ' The party, transport and reference elements are always empty in this report.
                Builder.Append("<Importer></Importer>")

                Builder.Append("<InMAWBOUCRBLNumber></InMAWBOUCRBLNumber>")

                Builder.Append("<InHAWBHUCRHBLNumber></InHAWBHUCRHBLNumber>")

                Builder.Append("<InVesselFlight></InVesselFlight>")

                Builder.Append("<Exporter></Exporter>")

                Builder.Append("<OutMAWBOUCRBLNumber></OutMAWBOUCRBLNumber>")

                Builder.Append("<OutHAWBHUCRHBLNumber></OutHAWBHUCRHBLNumber>")

                Builder.Append("<OutVesselFlight></OutVesselFlight>")

                Builder.Append("<MessageReferences></MessageReferences>")

                builder.Append("</TradeNetMessage>")
                ' The bar's Value is capped at Maximum, which was set to the number of rejection
                ' messages.
                objProgressbar.PerformStep()
            Next

            builder.Append("</InTrayReports>")
            ' This is the same shared output path, so the rejection report replaces any earlier
            ' in-tray report.
            Dim fileToSave = CalnoRixRegReader.getDatabaseDirectory & "InTrayReport.xml"
            If File.Exists(fileToSave) Then File.Delete(fileToSave)
            Dim writer As New IO.StreamWriter(fileToSave)
            writer.Write(builder)
            writer.Close()
        Catch ex As Exception
            Throw ex
        Finally
            ' Closing here runs whether or not the file was written.
            Connection.Close()
            ' Clearing the ByVal parameter does not release the caller's collection.
            objRejectionMessages = Nothing
        End Try
    End Sub

    'In Tray Reports 17 End
End Class
