' Builds an in-tray report as an XML file from a collection of permits that has already been
' loaded, with one shared Sub for each permit kind: inward non-payment updates, outward permits,
' outward updates and transhipment movement permits. Each Sub appends an XML declaration and an
' InTrayReports root to a StringBuilder. It then appends one TradeNetMessage element per permit,
' with the same child elements in the same order, and entity-escapes free-text values before
' appending them. A caller-supplied ToolStripProgressBar is sized to the collection count and
' stepped once per permit. The text is written only after the loop finishes, to InTrayReport.xml
' in the directory from CalnoRixRegReader.getDatabaseDirectory, so each call of any of these Subs
' replaces the report the previous call left there.
Imports System.Data.SqlClient
Imports System.IO
Imports TradEPermit.UC
Imports CalnoRix.Utilities
Imports System.Text

Partial Public Class GeneralReportXml

#Region "Reports in In Tray"
    ''' <summary>
    ''' Writes one TradeNetMessage per inward non-payment update permit. Job number, user, message
    ''' type, declaration type, approval date, permit number and importer come from the permit
    ''' itself. Supplier, transport references, vessel names, exporter, message reference and date
    ''' received are read from its InNonPayment child. The permit, that child, the child's
    ''' TradeNetMessage and UpdateInNonPayment must therefore all be set. The update indicator code
    ''' is turned into a readable label before output.
    ''' </summary>
    Public Shared Sub writeInTrayINPUPT(ByVal objInNonPaymentUpdatePermits As TradEPermit.UC.InNonPaymentUpdatePermits, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, ByVal dteDateFrom As Date, ByVal dteDateTo As Date, ByRef objProgressbar As ToolStripProgressBar)
        Dim xmlWriter As New StringBuilder
        Dim strConnString = "", strCheckStatus = "", intCount As Integer = 0, query As New StringBuilder
        Dim strInMAWBOUCRBLNumber As String = ""

        ' The connection string is looked up under the name SQLEXPRESS. If the connection cannot
        ' be opened, conn.Open throws, no XML is built or written, and the exception reaches the
        ' caller after the Finally block runs.
        strConnString = CalnoRixRegReader.getConnString("SQLEXPRESS", "")
        Dim conn As New SqlConnection(strConnString)
        Dim sqlCmd As New SqlCommand
        Try

            conn.Open()
            sqlCmd.Connection = conn
            sqlCmd.CommandTimeout = 120

            Dim strUpdateIndicator As String
            Dim strStatus As String


            ' The declaration names UTF-8, which is the encoding StreamWriter uses when it is
            ' built from just a path, so the bytes on disk agree with the declaration. No line
            ' breaks or indentation are appended, so the whole report is a single line of text.
            xmlWriter.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            xmlWriter.Append("<InTrayReports>")

            ' Maximum is set to the number of permits and PerformStep runs once per permit. The
            ' bar therefore fills exactly only when the caller's Step is 1 and Value starts at
            ' Minimum; with a larger Step it reaches Maximum early and stays clamped there.
            objProgressbar.Maximum = objInNonPaymentUpdatePermits.Count

            ' Permits are written in the collection's enumeration order. An empty collection still
            ' produces a well-formed file that holds only an empty InTrayReports root.
            For Each objInNonPaymentUpdatePermit As InNonPaymentUpdatePermit In objInNonPaymentUpdatePermits
                intCount = intCount + 1

                strUpdateIndicator = ""
                strStatus = ""

                ' Every row in this report is labelled Approved, whatever the permit holds; the
                ' empty-string reset just above is overwritten at once.
                strStatus = "Approved"

                strUpdateIndicator = objInNonPaymentUpdatePermit.UpdateInNonPayment.UpdateIndicatorCode
                ' Maps the update indicator code to a label, for example "PRG" becomes "Partial
                ' Refund (General)" and "AMR" becomes "Amendment and Refund". A code not listed
                ' here, including an empty one, falls through unchanged and is written as its raw
                ' letters.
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


                xmlWriter.Append("<TradeNetMessage>")
                ' JobNumber, ApprovalDate, PermitNo, DateReceived and MessageReferences are
                ' concatenated as they come, without the entity replacement applied to the text
                ' fields. Their values therefore reach the XML unchanged and, for non-string
                ' types, in the form Visual Basic's string conversion produces.
                xmlWriter.Append("<JobNumber>" & objInNonPaymentUpdatePermit.HeaderJobNumber & "</JobNumber>")

                Dim strTemp As String


                ' Each free-text field goes through the same five replacements of XML special
                ' characters, so a value such as a name with an ampersand or angle bracket cannot
                ' open or close markup inside its element. If the property is Nothing, the first
                ' Replace raises NullReferenceException, which leaves the loop, skips the file
                ' write and is rethrown by the Catch.
                strTemp = objInNonPaymentUpdatePermit.HeaderUserID
                ' Ampersands are escaped first so the entities added below are not escaped again.
                ' For example, "A<B" becomes "A&lt;B"; if "&" were handled last it would become
                ' "A&amp;lt;B". Trim also runs here, so later steps never see leading or trailing
                ' spaces.
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                ' The second Trim finds nothing to strip, because the replacements never add
                ' spaces at either end of the value.
                xmlWriter.Append("<UserID>" & strTemp.Trim & "</UserID>")

                strTemp = objInNonPaymentUpdatePermit.HeaderMessageType
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<MessageType>" & strTemp.Trim & "</MessageType>")

                strTemp = objInNonPaymentUpdatePermit.HeaderDeclarationType
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<DeclarationType>" & strTemp.Trim & "</DeclarationType>")

                ' Trim removes any padding from codes that fell through the Select Case unmapped;
                ' the mapped labels carry none.
                xmlWriter.Append("<UpdateIndicator>" & strUpdateIndicator.Trim & "</UpdateIndicator>")
                xmlWriter.Append("<ApprovalDate>" & objInNonPaymentUpdatePermit.HeaderApprovalDate & "</ApprovalDate>")
                xmlWriter.Append("<PermitNo>" & objInNonPaymentUpdatePermit.HeaderPermitNumber & "</PermitNo>")

                xmlWriter.Append("<Status>" & strStatus.Trim & "</Status>")

                ' DateReceived is reached through InNonPayment.TradeNetMessage, so a permit
                ' without that child or message raises NullReferenceException here and no report
                ' is written.
                xmlWriter.Append("<DateReceived>" & objInNonPaymentUpdatePermit.InNonPayment.TradeNetMessage.DateReceived & "</DateReceived>")


                ' The importer name is taken from the permit's own header, while the supplier and
                ' every field after it come from the InNonPayment child.
                strTemp = objInNonPaymentUpdatePermit.HeaderImporterName
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<Importer>" & strTemp.Trim & "</Importer>")

                strTemp = objInNonPaymentUpdatePermit.InNonPayment.HeaderSupplierManufacturerName
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<SupplierManufacturerName>" & strTemp.Trim & "</SupplierManufacturerName>")

                ' Element names differ from the property names: HeaderInMAWBOUCROBLNumber is
                ' written as InMAWBOUCRBLNumber, and vessel names are written as InVesselFlight
                ' and OutVesselFlight. Whatever reads the report depends on the element names, so
                ' keep them unchanged when properties are renamed.
                strTemp = objInNonPaymentUpdatePermit.InNonPayment.HeaderInMAWBOUCROBLNumber
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                ' There is no final Trim here, but the Trim after the ampersand replacement has
                ' already removed outer spaces, so the output matches the trimmed fields above.
                xmlWriter.Append("<InMAWBOUCRBLNumber>" & strTemp & "</InMAWBOUCRBLNumber>")

                strTemp = objInNonPaymentUpdatePermit.InNonPayment.HeaderInHAWBHUCRHBLNumber
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<InHAWBHUCRHBLNumber>" & strTemp & "</InHAWBHUCRHBLNumber>")

                strTemp = objInNonPaymentUpdatePermit.InNonPayment.HeaderInVesselName
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<InVesselFlight>" & strTemp & "</InVesselFlight>")

                strTemp = objInNonPaymentUpdatePermit.InNonPayment.HeaderExporterName
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<Exporter>" & strTemp & "</Exporter>")

                strTemp = objInNonPaymentUpdatePermit.InNonPayment.HeaderOutMAWBOUCROBLNumber
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<OutMAWBOUCRBLNumber>" & strTemp & "</OutMAWBOUCRBLNumber>")

                strTemp = objInNonPaymentUpdatePermit.InNonPayment.HeaderOutHAWBHUCRHBLNumber
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<OutHAWBHUCRHBLNumber>" & strTemp & "</OutHAWBHUCRHBLNumber>")

                strTemp = objInNonPaymentUpdatePermit.InNonPayment.HeaderOutVesselName
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<OutVesselFlight>" & strTemp & "</OutVesselFlight>")

                ' The singular HeaderMessageReference of the InNonPayment child fills the plural
                ' MessageReferences element as is. This element closes each message in every one
                ' of these reports.
                xmlWriter.Append("<MessageReferences>" & objInNonPaymentUpdatePermit.InNonPayment.HeaderMessageReference & "</MessageReferences>")
                xmlWriter.Append("</TradeNetMessage>")
                ' Advances the bar once per completed permit. If a permit throws, the bar stays
                ' part-way and the exception leaves the loop.
                objProgressbar.PerformStep()
            Next

            ' Closing the root after the loop keeps the document well-formed even when no permits
            ' were appended.
            xmlWriter.Append("</InTrayReports>")

            ' The directory value is joined directly to the file name, so it must end with a path
            ' separator for the file to land inside that directory.
            Dim filename As String = CalnoRixRegReader.getDatabaseDirectory() & "InTrayReport.xml"

            ' Any earlier report is removed so that the file holds only this run's permits. This
            ' step runs only after the whole string is built, so an exception while formatting
            ' permits leaves the previous report on disk.
            If File.Exists(filename) Then
                File.Delete(filename)
            End If

            ' A StreamWriter built from a path writes UTF-8 without a byte order mark, and Write
            ' sends the builder's full text. Close then flushes the text and releases the file so
            ' the report can be opened by other code.
            Dim sw As StreamWriter = New StreamWriter(filename)
            sw.Write(xmlWriter)
            sw.Close()

        Catch ex As Exception
            ' Any failure reaches the caller as an exception. The Sub shows no message and returns
            ' no status, so the caller must catch errors to tell the user.
            Throw ex
        Finally
            ' Runs on success and on failure. SqlConnection.Close does nothing harmful when Open
            ' had failed and the connection was never opened.
            conn.Close()
            ' Setting the ByVal parameter to Nothing clears only this Sub's copy of the reference;
            ' the caller's collection and its permits are left as they were.
            objInNonPaymentUpdatePermits = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Writes one TradeNetMessage per outward permit. Every field, including the message reference,
    ''' comes from the permit itself, except DateReceived, which is read from its Outward child's
    ''' TradeNetMessage. No update code is read, so UpdateIndicator is written empty for each row.
    ''' </summary>
    Public Shared Sub writeInTrayOUTPMT(ByVal objOutwardPermits As TradEPermit.UC.OutwardPermits, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, ByVal dteDateFrom As Date, ByVal dteDateTo As Date, ByRef objProgressbar As ToolStripProgressBar)
        Dim xmlWriter As New StringBuilder
        Dim strConnString = "", strCheckStatus = "", intCount As Integer = 0, query As New StringBuilder
        Dim strStatus As String = ""
        Dim strInMAWBOUCRBLNumber As String = ""

        strConnString = CalnoRixRegReader.getConnString("SQLEXPRESS", "")
        Dim conn As New SqlConnection(strConnString)
        Dim sqlCmd As New SqlCommand
        Try

            conn.Open()
            sqlCmd.Connection = conn
            sqlCmd.CommandTimeout = 120

            ' Status is set once before the loop because it is the same for every row; each
            ' outward permit appears as Approved.
            strStatus = "Approved"

            xmlWriter.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            xmlWriter.Append("<InTrayReports>")

            ' As in the inward update report, Maximum equals the permit count and one step is
            ' performed per permit written.
            objProgressbar.Maximum = objOutwardPermits.Count

            For Each objOutwardPermit As OutwardPermit In objOutwardPermits
                intCount = intCount + 1

                xmlWriter.Append("<TradeNetMessage>")
                xmlWriter.Append("<JobNumber>" & objOutwardPermit.HeaderJobNumber & "</JobNumber>")

                Dim strTemp As String

                strTemp = objOutwardPermit.HeaderUserID
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<UserID>" & strTemp.Trim & "</UserID>")

                strTemp = objOutwardPermit.HeaderMessageType
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<MessageType>" & strTemp.Trim & "</MessageType>")

                strTemp = objOutwardPermit.HeaderDeclarationType
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<DeclarationType>" & strTemp.Trim & "</DeclarationType>")

                ' The empty UpdateIndicator element keeps the same child elements in the same
                ' order as the update reports, so one reader can handle any of these files.
                xmlWriter.Append("<UpdateIndicator></UpdateIndicator>")
                xmlWriter.Append("<ApprovalDate>" & objOutwardPermit.HeaderApprovalDate & "</ApprovalDate>")
                xmlWriter.Append("<PermitNo>" & objOutwardPermit.HeaderPermitNumber & "</PermitNo>")

                xmlWriter.Append("<Status>" & strStatus.Trim & "</Status>")

                ' Only DateReceived goes through the Outward child here, so that child and its
                ' TradeNetMessage must be set for every permit.
                xmlWriter.Append("<DateReceived>" & objOutwardPermit.Outward.TradeNetMessage.DateReceived & "</DateReceived>")

                strTemp = objOutwardPermit.HeaderImporterName
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<Importer>" & strTemp.Trim & "</Importer>")

                ' Unlike the inward update report, the transport, vessel and exporter fields are
                ' read straight from the permit's header rather than from a child object.
                strTemp = objOutwardPermit.HeaderInMAWBOUCROBLNumber
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<InMAWBOUCRBLNumber>" & strTemp & "</InMAWBOUCRBLNumber>")

                strTemp = objOutwardPermit.HeaderInHAWBHUCRHBLNumber
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<InHAWBHUCRHBLNumber>" & strTemp & "</InHAWBHUCRHBLNumber>")

                strTemp = objOutwardPermit.HeaderInVesselName
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<InVesselFlight>" & strTemp & "</InVesselFlight>")

                strTemp = objOutwardPermit.HeaderExporterName
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<Exporter>" & strTemp & "</Exporter>")

                strTemp = objOutwardPermit.HeaderOutMAWBOUCROBLNumber
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<OutMAWBOUCRBLNumber>" & strTemp & "</OutMAWBOUCRBLNumber>")

                strTemp = objOutwardPermit.HeaderOutHAWBHUCRHBLNumber
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<OutHAWBHUCRHBLNumber>" & strTemp & "</OutHAWBHUCRHBLNumber>")

                strTemp = objOutwardPermit.HeaderOutVesselName
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<OutVesselFlight>" & strTemp & "</OutVesselFlight>")

                ' The message reference comes from the permit's own header and is appended without
                ' entity replacement.
                xmlWriter.Append("<MessageReferences>" & objOutwardPermit.HeaderMessageReference & "</MessageReferences>")
                xmlWriter.Append("</TradeNetMessage>")
                objProgressbar.PerformStep()
            Next

            xmlWriter.Append("</InTrayReports>")

            ' This is the same file name the other three Subs use, so whichever report ran last is
            ' the one on disk.
            Dim filename As String = CalnoRixRegReader.getDatabaseDirectory() & "InTrayReport.xml"

            If File.Exists(filename) Then
                File.Delete(filename)
            End If

            Dim sw As StreamWriter = New StreamWriter(filename)
            sw.Write(xmlWriter)
            sw.Close()

        Catch ex As Exception
            Throw ex
        Finally
            conn.Close()
            objOutwardPermits = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Writes one TradeNetMessage per outward update permit and maps its UpdateOutward indicator
    ''' code to a label with the same table as writeInTrayINPUPT. Job number, user, message and
    ''' declaration types, approval date, permit number and importer come from the permit. Transport
    ''' references, vessels, exporter, message reference and date received come from its Outward
    ''' child, so UpdateOutward, Outward and Outward.TradeNetMessage must all be set.
    ''' </summary>
    Public Shared Sub writeInTrayOUTUPT(ByVal objOutwardUpdatePermits As TradEPermit.UC.OutwardUpdatePermits, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, ByVal dteDateFrom As Date, ByVal dteDateTo As Date, ByRef objProgressbar As ToolStripProgressBar)
        Dim xmlWriter As New StringBuilder
        Dim strConnString = "", strCheckStatus = "", intCount As Integer = 0, query As New StringBuilder
        Dim strInMAWBOUCRBLNumber As String = ""

        strConnString = CalnoRixRegReader.getConnString("SQLEXPRESS", "")
        Dim conn As New SqlConnection(strConnString)
        Dim sqlCmd As New SqlCommand
        Try

            conn.Open()
            sqlCmd.Connection = conn
            sqlCmd.CommandTimeout = 120

            Dim strUpdateIndicator As String
            Dim strStatus As String

            xmlWriter.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            xmlWriter.Append("<InTrayReports>")

            objProgressbar.Maximum = objOutwardUpdatePermits.Count

            For Each objOutwardUpdatePermit As OutwardUpdatePermit In objOutwardUpdatePermits
                intCount = intCount + 1

                strUpdateIndicator = ""
                strStatus = ""

                strStatus = "Approved"

                ' Uses the same code table as the inward update report. The two Select Case blocks
                ' must list the same codes and labels, or one code would read differently in the
                ' two reports; an unlisted code is written raw.
                strUpdateIndicator = objOutwardUpdatePermit.UpdateOutward.UpdateIndicatorCode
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

                xmlWriter.Append("<TradeNetMessage>")
                xmlWriter.Append("<JobNumber>" & objOutwardUpdatePermit.HeaderJobNumber & "</JobNumber>")

                Dim strTemp As String

                strTemp = objOutwardUpdatePermit.HeaderUserID
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<UserID>" & strTemp.Trim & "</UserID>")

                strTemp = objOutwardUpdatePermit.HeaderMessageType
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<MessageType>" & strTemp.Trim & "</MessageType>")

                strTemp = objOutwardUpdatePermit.HeaderDeclarationType
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<DeclarationType>" & strTemp.Trim & "</DeclarationType>")

                ' Trim strips padding only from unmapped codes that fell through; a code of
                ' Nothing would raise NullReferenceException here.
                xmlWriter.Append("<UpdateIndicator>" & strUpdateIndicator.Trim & "</UpdateIndicator>")
                xmlWriter.Append("<ApprovalDate>" & objOutwardUpdatePermit.HeaderApprovalDate & "</ApprovalDate>")
                xmlWriter.Append("<PermitNo>" & objOutwardUpdatePermit.HeaderPermitNumber & "</PermitNo>")

                xmlWriter.Append("<Status>" & strStatus.Trim & "</Status>")

                ' DateReceived is read through the Outward child's TradeNetMessage, the same path
                ' used for the transport fields below.
                xmlWriter.Append("<DateReceived>" & objOutwardUpdatePermit.Outward.TradeNetMessage.DateReceived & "</DateReceived>")

                strTemp = objOutwardUpdatePermit.HeaderImporterName
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<Importer>" & strTemp.Trim & "</Importer>")

                ' From this field on, values come from the Outward child rather than from the
                ' update permit's own header, while the importer above still comes from the
                ' permit.
                strTemp = objOutwardUpdatePermit.Outward.HeaderInMAWBOUCROBLNumber
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<InMAWBOUCRBLNumber>" & strTemp & "</InMAWBOUCRBLNumber>")

                strTemp = objOutwardUpdatePermit.Outward.HeaderInHAWBHUCRHBLNumber
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<InHAWBHUCRHBLNumber>" & strTemp & "</InHAWBHUCRHBLNumber>")

                strTemp = objOutwardUpdatePermit.Outward.HeaderInVesselName
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<InVesselFlight>" & strTemp & "</InVesselFlight>")

                strTemp = objOutwardUpdatePermit.Outward.HeaderExporterName
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<Exporter>" & strTemp & "</Exporter>")

                strTemp = objOutwardUpdatePermit.Outward.HeaderOutMAWBOUCROBLNumber
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<OutMAWBOUCRBLNumber>" & strTemp & "</OutMAWBOUCRBLNumber>")

                strTemp = objOutwardUpdatePermit.Outward.HeaderOutHAWBHUCRHBLNumber
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<OutHAWBHUCRHBLNumber>" & strTemp & "</OutHAWBHUCRHBLNumber>")

                strTemp = objOutwardUpdatePermit.Outward.HeaderOutVesselName
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<OutVesselFlight>" & strTemp & "</OutVesselFlight>")

                ' The message reference is taken from the Outward child, not from the update
                ' permit, and is appended without entity replacement.
                xmlWriter.Append("<MessageReferences>" & objOutwardUpdatePermit.Outward.HeaderMessageReference & "</MessageReferences>")
                xmlWriter.Append("</TradeNetMessage>")
                objProgressbar.PerformStep()
            Next

            xmlWriter.Append("</InTrayReports>")

            ' The same shared file name is used, so this report replaces any in-tray report
            ' written before it.
            Dim filename As String = CalnoRixRegReader.getDatabaseDirectory() & "InTrayReport.xml"

            If File.Exists(filename) Then
                File.Delete(filename)
            End If

            Dim sw As StreamWriter = New StreamWriter(filename)
            sw.Write(xmlWriter)
            sw.Close()

        Catch ex As Exception
            Throw ex
        Finally
            conn.Close()
            objOutwardUpdatePermits = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Writes one TradeNetMessage per transhipment movement permit, following the layout of
    ''' writeInTrayOUTPMT: a fixed Approved status, an empty UpdateIndicator, and transport fields
    ''' from the permit itself. DateReceived and the message reference are taken from its
    ''' TranshipmentMovement child.
    ''' </summary>
    Public Shared Sub writeInTrayTNPPMT(ByVal objTranshipmentMovementPermits As TradEPermit.UC.TranshipmentMovementPermits, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, ByVal dteDateFrom As Date, ByVal dteDateTo As Date, ByRef objProgressbar As ToolStripProgressBar)
        Dim xmlWriter As New StringBuilder
        Dim strConnString = "", strCheckStatus = "", intCount As Integer = 0, query As New StringBuilder
        Dim strStatus As String = ""
        Dim strInMAWBOUCRBLNumber As String = ""

        strConnString = CalnoRixRegReader.getConnString("SQLEXPRESS", "")
        Dim conn As New SqlConnection(strConnString)
        Dim sqlCmd As New SqlCommand
        Try

            conn.Open()
            sqlCmd.Connection = conn
            sqlCmd.CommandTimeout = 120

            ' Every transhipment row gets the same Approved status, so it is set once before the
            ' loop.
            strStatus = "Approved"

            xmlWriter.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            xmlWriter.Append("<InTrayReports>")

            objProgressbar.Maximum = objTranshipmentMovementPermits.Count

            For Each objTranshipmentMovementPermit As TranshipmentMovementPermit In objTranshipmentMovementPermits
                intCount = intCount + 1

                xmlWriter.Append("<TradeNetMessage>")
                xmlWriter.Append("<JobNumber>" & objTranshipmentMovementPermit.HeaderJobNumber & "</JobNumber>")


                Dim strTemp As String

                strTemp = objTranshipmentMovementPermit.HeaderUserID
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<UserID>" & strTemp.Trim & "</UserID>")

                strTemp = objTranshipmentMovementPermit.HeaderMessageType
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<MessageType>" & strTemp.Trim & "</MessageType>")

                strTemp = objTranshipmentMovementPermit.HeaderDeclarationType
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<DeclarationType>" & strTemp.Trim & "</DeclarationType>")

                ' Written empty so that every in-tray report has identical child elements in the
                ' same order.
                xmlWriter.Append("<UpdateIndicator></UpdateIndicator>")
                xmlWriter.Append("<ApprovalDate>" & objTranshipmentMovementPermit.HeaderApprovalDate & "</ApprovalDate>")
                xmlWriter.Append("<PermitNo>" & objTranshipmentMovementPermit.HeaderPermitNumber & "</PermitNo>")

                xmlWriter.Append("<Status>" & strStatus.Trim & "</Status>")

                ' DateReceived needs the TranshipmentMovement child and its TradeNetMessage to be
                ' set; otherwise NullReferenceException stops the report before anything is
                ' written.
                xmlWriter.Append("<DateReceived>" & objTranshipmentMovementPermit.TranshipmentMovement.TradeNetMessage.DateReceived & "</DateReceived>")

                strTemp = objTranshipmentMovementPermit.HeaderImporterName
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<Importer>" & strTemp.Trim & "</Importer>")

                strTemp = objTranshipmentMovementPermit.HeaderInMAWBOUCROBLNumber
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<InMAWBOUCRBLNumber>" & strTemp & "</InMAWBOUCRBLNumber>")

                strTemp = objTranshipmentMovementPermit.HeaderInHAWBHUCRHBLNumber
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<InHAWBHUCRHBLNumber>" & strTemp & "</InHAWBHUCRHBLNumber>")

                strTemp = objTranshipmentMovementPermit.HeaderInVesselName
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<InVesselFlight>" & strTemp & "</InVesselFlight>")

                strTemp = objTranshipmentMovementPermit.HeaderExporterName
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<Exporter>" & strTemp & "</Exporter>")

                strTemp = objTranshipmentMovementPermit.HeaderOutMAWBOUCROBLNumber
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<OutMAWBOUCRBLNumber>" & strTemp & "</OutMAWBOUCRBLNumber>")

                strTemp = objTranshipmentMovementPermit.HeaderOutHAWBHUCRHBLNumber
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<OutHAWBHUCRHBLNumber>" & strTemp & "</OutHAWBHUCRHBLNumber>")

                strTemp = objTranshipmentMovementPermit.HeaderOutVesselName
                strTemp = strTemp.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                xmlWriter.Append("<OutVesselFlight>" & strTemp & "</OutVesselFlight>")

                ' The message reference comes from the TranshipmentMovement child, unlike the
                ' other fields, which are read from the permit's header.
                xmlWriter.Append("<MessageReferences>" & objTranshipmentMovementPermit.TranshipmentMovement.HeaderMessageReference & "</MessageReferences>")
                xmlWriter.Append("</TradeNetMessage>")
                objProgressbar.PerformStep()
            Next

            xmlWriter.Append("</InTrayReports>")

            ' Shares InTrayReport.xml with the other three Subs, so only the latest report of any
            ' kind is kept.
            Dim filename As String = CalnoRixRegReader.getDatabaseDirectory() & "InTrayReport.xml"

            If File.Exists(filename) Then
                File.Delete(filename)
            End If

            ' The report is written in one call once every permit has been formatted, so a
            ' formatting failure never leaves a half-built list from this run in the file.
            Dim sw As StreamWriter = New StreamWriter(filename)
            sw.Write(xmlWriter)
            sw.Close()

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed whether writing succeeded or threw, and clearing the ByVal
            ' parameter leaves the caller's collection untouched.
            conn.Close()
            objTranshipmentMovementPermits = Nothing
        End Try
    End Sub

#End Region

End Class
