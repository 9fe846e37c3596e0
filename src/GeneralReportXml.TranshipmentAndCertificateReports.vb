' Turns four kinds of transhipment and certificate records into one flat XML report, saved as
' DeclarationReport.xml in the directory that CalnoRixRegReader.getDatabaseDirectory returns. Each
' shared method walks its collection once and appends one TradeNetMessage element per record to a
' StringBuilder under a single DeclarationReport root, escaping the header text fields as it goes.
' Only after the whole document is built does a method delete any existing report and write the
' new one. All four methods write to the same file, so each call replaces whatever the previous
' call left there. No state is kept between calls, and the methods need no particular calling
' order.
Imports System.IO
Imports System.Text
Imports CalnoRix.Utilities

Partial Public Class GeneralReportXml

#Region "TranshipmentMovementUpdate"
    ''' <summary>
    ''' Builds the report from transhipment movement updates. Each record gives one TradeNetMessage
    ''' with its header fields in a fixed order, ending with status and message reference. The text
    ''' comes only from the items of the collection, and each field is read from the record's own
    ''' header properties.
    ''' </summary>
    Public Shared Sub writeTNPUPD(ByVal objTranshipmentMovementsUpdates As TradEPermit.UC.TranshipmentMovementUpdates, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)

        ' Holds the entire document in memory, so nothing reaches disk until every record has been
        ' appended without an exception.
        Dim sbSQL As New System.Text.StringBuilder
        Dim strValue As String = ""
        Dim intCount As Integer = 0
        Dim sbMobile As New StringBuilder

        ' Scratch value that each field overwrites in turn before it is appended, so no text
        ' carries over from one element or record to the next.
        Dim strTempRegNo As String
        Dim strProfile As String = ""


        ' The declaration names UTF-8, and a StreamWriter created from a path alone encodes as
        ' UTF-8 without a byte-order mark, so the bytes on disk match it. Nothing adds line
        ' breaks, so the whole document ends up on one line.
        sbSQL.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
        ' A single root wraps every record. With an empty collection the loop body never runs and
        ' the file holds only <DeclarationReport></DeclarationReport>.
        sbSQL.Append("<DeclarationReport>")


        ' Records appear in the order the collection enumerates them, each closed before the next
        ' one opens.
        For Each objTranshipmentMovementsUpdate As TradEPermit.UC.TranshipmentMovementUpdate In objTranshipmentMovementsUpdates
            sbSQL.Append("<TradeNetMessage>")

            ' The & must be replaced first. Otherwise the & in the entities added by the later
            ' replacements would be escaped again, turning "<" into "&amp;lt;". For example, "
            ' A & B <Ltd> " becomes "A &amp; B &lt;Ltd&gt;". Trim only removes surrounding
            ' whitespace, so running it after the first Replace changes nothing. A value that
            ' is empty or all spaces gives an empty element.
            strTempRegNo = objTranshipmentMovementsUpdate.HeaderJobNumber.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            ' Element text strictly needs only & and < escaped, but quotes, apostrophes and > are
            ' also turned into entities. An XML parser reads all five back to the original
            ' characters.
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            ' The tag names and their order here define the structure of every record in the file.
            ' Renaming or reordering one changes what a reader of DeclarationReport.xml finds.
            sbSQL.Append("<JobNumber>" & strTempRegNo & "</JobNumber>")

            ' A Nothing HeaderUserID makes Replace throw NullReferenceException. The method then
            ' ends inside the loop, before the file code at the bottom, so any earlier report on
            ' disk stays as it was.
            strTempRegNo = objTranshipmentMovementsUpdate.HeaderUserID.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<UserID>" & strTempRegNo & "</UserID>")

            ' Taken from the record's own HeaderMessageType, so different records in one report
            ' can carry different message types.
            strTempRegNo = objTranshipmentMovementsUpdate.HeaderMessageType.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<MessageType>" & strTempRegNo & "</MessageType>")


            ' Example: " T&S " becomes " T&amp;S " after the first Replace and "T&amp;S" after
            ' Trim, giving <DeclarationType>T&amp;S</DeclarationType>.
            strTempRegNo = objTranshipmentMovementsUpdate.HeaderDeclarationType.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<DeclarationType>" & strTempRegNo & "</DeclarationType>")

            ' Example: an importer named East's "Best" is written as East&apos;s &quot;Best&quot;,
            ' which a parser turns back into the original name.
            strTempRegNo = objTranshipmentMovementsUpdate.HeaderImporterName.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<Importer>" & strTempRegNo & "</Importer>")

            ' Inbound reference numbers and vessel name come before the exporter, and the outbound
            ' ones follow it. Each record therefore reads inbound details, exporter, then outbound
            ' details.
            strTempRegNo = objTranshipmentMovementsUpdate.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<InMAWBOUCROBLNumber>" & strTempRegNo & "</InMAWBOUCROBLNumber>")

            strTempRegNo = objTranshipmentMovementsUpdate.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<InHAWBHUCRHBLNumber>" & strTempRegNo & "</InHAWBHUCRHBLNumber>")

            strTempRegNo = objTranshipmentMovementsUpdate.HeaderInVesselName.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<InVesselName>" & strTempRegNo & "</InVesselName>")

            strTempRegNo = objTranshipmentMovementsUpdate.HeaderExporterName.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<Exporter>" & strTempRegNo & "</Exporter>")

            strTempRegNo = objTranshipmentMovementsUpdate.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<OutMAWBUCROBLNumber>" & strTempRegNo & "</OutMAWBUCROBLNumber>")

            strTempRegNo = objTranshipmentMovementsUpdate.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<OutHAWBHUCRHBLNumber>" & strTempRegNo & "</OutHAWBHUCRHBLNumber>")

            strTempRegNo = objTranshipmentMovementsUpdate.HeaderOutVesselName.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<OutVesselName>" & strTempRegNo & "</OutVesselName>")

            ' Status and message reference are concatenated directly, so their text appears
            ' exactly as the record holds it. VB's & treats Nothing as an empty string, so a
            ' missing value gives an empty element rather than an exception.
            sbSQL.Append("<MessageStatus>" & objTranshipmentMovementsUpdate.TradeNetMessageStatus & "</MessageStatus>")

            sbSQL.Append("<MessageReference>" & objTranshipmentMovementsUpdate.HeaderMessageReference & "</MessageReference>")

            ' Closes this record's element after all of its fields, keeping each TradeNetMessage
            ' properly nested under the root.
            sbSQL.Append("</TradeNetMessage>")
        Next

        ' The root is closed only once the loop has finished. If any record throws, execution
        ' never reaches this line or the file handling below.
        sbSQL.Append("</DeclarationReport>")

        ' The directory string is joined to the file name with no separator added.
        ' getDatabaseDirectory must therefore return a path ending in one for the report to land
        ' inside that directory.
        Dim strPath As String = CalnoRixRegReader.getDatabaseDirectory() & "DeclarationReport.xml"

        ' Removes any earlier report so the file reflects only this call's records. If Delete
        ' throws, for example because another process has the file open, the method ends with
        ' nothing written.
        If File.Exists(strPath) = True Then
            File.Delete(strPath)
        End If

        ' Opening by path alone creates the file fresh and encodes it as UTF-8, matching the
        ' declaration at the top of the document.
        Dim wrFile As StreamWriter = New StreamWriter(strPath)
        ' Finally closes the writer even when Write throws. Closing flushes the buffered text and
        ' releases the file handle, so a later call can delete or recreate the file.
        Try
            ' Writes the builder's full text in one call.
            wrFile.Write(sbSQL)
        Finally
            'close the stream
            wrFile.Close()
        End Try

    End Sub
#End Region

#Region "TranshipmentMovementUpdatePermit"
    ''' <summary>
    ''' Produces the same report layout as writeTNPUPD for permit records, with a PermitNumber
    ''' element added between DeclarationType and Importer. The escaping, tag order and output path
    ''' are otherwise the same, so calling it replaces any report the other methods wrote.
    ''' </summary>
    Public Shared Sub writeTNPUPT(ByVal objTranshipmentMovementUpdatePermits As TradEPermit.UC.TranshipmentMovementUpdatePermits, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)

        ' Accumulates the whole document, so a failure on any record leaves the disk untouched.
        Dim sbSQL As New System.Text.StringBuilder
        Dim strValue As String = ""
        Dim intCount As Integer = 0
        Dim sbMobile As New StringBuilder

        Dim strTempRegNo As String
        Dim strProfile As String = ""


        ' Same UTF-8 declaration and single root as the other three methods, built as one line of
        ' text.
        sbSQL.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
        sbSQL.Append("<DeclarationReport>")


        ' Records are written in enumeration order, one TradeNetMessage each.
        For Each objTranshipmentMovementUpdatePermit As TradEPermit.UC.TranshipmentMovementUpdatePermit In objTranshipmentMovementUpdatePermits
            sbSQL.Append("<TradeNetMessage>")

            ' Every escaped field follows the same pattern: replace &, trim, then replace quote,
            ' apostrophe, < and >. A change to one field's escaping has to be repeated for every
            ' field in all four methods to keep the reports consistent.
            strTempRegNo = objTranshipmentMovementUpdatePermit.HeaderJobNumber.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<JobNumber>" & strTempRegNo & "</JobNumber>")

            strTempRegNo = objTranshipmentMovementUpdatePermit.HeaderUserID.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<UserID>" & strTempRegNo & "</UserID>")

            ' The message type comes from the record's header, not from the strMessageType
            ' argument.
            strTempRegNo = objTranshipmentMovementUpdatePermit.HeaderMessageType.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<MessageType>" & strTempRegNo & "</MessageType>")


            strTempRegNo = objTranshipmentMovementUpdatePermit.HeaderDeclarationType.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<DeclarationType>" & strTempRegNo & "</DeclarationType>")


            ' PermitNumber is the field this report adds to the writeTNPUPD layout. A Nothing
            ' HeaderPermitNumber throws at Replace before any file work starts.
            strTempRegNo = objTranshipmentMovementUpdatePermit.HeaderPermitNumber.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<PermitNumber>" & strTempRegNo & "</PermitNumber>")

            ' Example: "  Smith & Sons  " becomes "Smith &amp; Sons" once the ampersand is
            ' replaced and the surrounding spaces are trimmed.
            strTempRegNo = objTranshipmentMovementUpdatePermit.HeaderImporterName.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<Importer>" & strTempRegNo & "</Importer>")

            strTempRegNo = objTranshipmentMovementUpdatePermit.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<InMAWBOUCROBLNumber>" & strTempRegNo & "</InMAWBOUCROBLNumber>")

            strTempRegNo = objTranshipmentMovementUpdatePermit.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<InHAWBHUCRHBLNumber>" & strTempRegNo & "</InHAWBHUCRHBLNumber>")

            strTempRegNo = objTranshipmentMovementUpdatePermit.HeaderInVesselName.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<InVesselName>" & strTempRegNo & "</InVesselName>")

            strTempRegNo = objTranshipmentMovementUpdatePermit.HeaderExporterName.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<Exporter>" & strTempRegNo & "</Exporter>")

            strTempRegNo = objTranshipmentMovementUpdatePermit.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<OutMAWBUCROBLNumber>" & strTempRegNo & "</OutMAWBUCROBLNumber>")

            strTempRegNo = objTranshipmentMovementUpdatePermit.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<OutHAWBHUCRHBLNumber>" & strTempRegNo & "</OutHAWBHUCRHBLNumber>")

            strTempRegNo = objTranshipmentMovementUpdatePermit.HeaderOutVesselName.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<OutVesselName>" & strTempRegNo & "</OutVesselName>")

            ' Status comes from the record's flat TradeNetMessageStatus property and is appended
            ' exactly as held.
            sbSQL.Append("<MessageStatus>" & objTranshipmentMovementUpdatePermit.TradeNetMessageStatus & "</MessageStatus>")

            sbSQL.Append("<MessageReference>" & objTranshipmentMovementUpdatePermit.HeaderMessageReference & "</MessageReference>")

            sbSQL.Append("</TradeNetMessage>")
        Next

        ' Reached only when every record has been appended without an exception.
        sbSQL.Append("</DeclarationReport>")

        ' The same file name as every other method here, so the last method called determines what
        ' the file contains.
        Dim strPath As String = CalnoRixRegReader.getDatabaseDirectory() & "DeclarationReport.xml"

        ' Clears the previous report before the new text is written.
        If File.Exists(strPath) = True Then
            File.Delete(strPath)
        End If

        ' The writer is created, written and closed in sequence. The file's contents are complete
        ' only after Close has flushed the buffered text.
        Dim wrFile As StreamWriter = New StreamWriter(strPath)
        wrFile.Write(sbSQL)
        'close the stream
        wrFile.Close()

    End Sub
#End Region

#Region "CommodityOrigin"
    ''' <summary>
    ''' Writes certificate-of-origin records in the writeTNPUPD layout, with no PermitNumber
    ''' element. The status is read from the record's nested TradeNetMessage object rather than from
    ''' a flat property.
    ''' </summary>
    Public Shared Sub writeCOODEC(ByVal objCertificateOfOrigins As TradEPermit.UC.CertificateOfOrigins, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)

        ' Builder for the complete document; the file is touched only after it has been fully
        ' assembled.
        Dim sbSQL As New System.Text.StringBuilder
        Dim strValue As String = ""
        Dim intCount As Integer = 0
        Dim sbMobile As New StringBuilder

        Dim strTempRegNo As String
        Dim strProfile As String = ""


        ' Declaration and root are written once, before any record, so every TradeNetMessage sits
        ' inside the same root.
        sbSQL.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
        sbSQL.Append("<DeclarationReport>")


        ' Each certificate of origin becomes one TradeNetMessage, in enumeration order.
        For Each objCertificateOfOrigin As TradEPermit.UC.CertificateOfOrigin In objCertificateOfOrigins
            sbSQL.Append("<TradeNetMessage>")

            ' Escape & before the other characters, or their entities would become &amp;lt;
            ' and similar. Every header field read here must be non-Nothing, or Replace throws
            ' and no file is written.
            strTempRegNo = objCertificateOfOrigin.HeaderJobNumber.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<JobNumber>" & strTempRegNo & "</JobNumber>")

            strTempRegNo = objCertificateOfOrigin.HeaderUserID.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<UserID>" & strTempRegNo & "</UserID>")

            strTempRegNo = objCertificateOfOrigin.HeaderMessageType.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<MessageType>" & strTempRegNo & "</MessageType>")


            ' Example: a declaration type of "A<B" is written as "A&lt;B", keeping the element
            ' text from being read as the start of a tag.
            strTempRegNo = objCertificateOfOrigin.HeaderDeclarationType.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<DeclarationType>" & strTempRegNo & "</DeclarationType>")

            strTempRegNo = objCertificateOfOrigin.HeaderImporterName.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<Importer>" & strTempRegNo & "</Importer>")


            ' The inbound fields follow the importer and precede the exporter, the same order as
            ' in the other three reports.
            strTempRegNo = objCertificateOfOrigin.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<InMAWBOUCROBLNumber>" & strTempRegNo & "</InMAWBOUCROBLNumber>")

            strTempRegNo = objCertificateOfOrigin.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<InHAWBHUCRHBLNumber>" & strTempRegNo & "</InHAWBHUCRHBLNumber>")

            strTempRegNo = objCertificateOfOrigin.HeaderInVesselName.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<InVesselName>" & strTempRegNo & "</InVesselName>")

            strTempRegNo = objCertificateOfOrigin.HeaderExporterName.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<Exporter>" & strTempRegNo & "</Exporter>")

            ' The outbound fields follow the exporter, completing the same inbound, exporter,
            ' outbound order.
            strTempRegNo = objCertificateOfOrigin.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<OutMAWBUCROBLNumber>" & strTempRegNo & "</OutMAWBUCROBLNumber>")

            strTempRegNo = objCertificateOfOrigin.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<OutHAWBHUCRHBLNumber>" & strTempRegNo & "</OutHAWBHUCRHBLNumber>")

            strTempRegNo = objCertificateOfOrigin.HeaderOutVesselName.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<OutVesselName>" & strTempRegNo & "</OutVesselName>")

            ' MessageStatus is read through the nested TradeNetMessage object, so every record
            ' must have that object set. A Nothing there throws NullReferenceException and no file
            ' is written.
            sbSQL.Append("<MessageStatus>" & objCertificateOfOrigin.TradeNetMessage.MessageStatus & "</MessageStatus>")

            ' The message reference is concatenated as held; a Nothing value becomes an empty
            ' element.
            sbSQL.Append("<MessageReference>" & objCertificateOfOrigin.HeaderMessageReference & "</MessageReference>")

            sbSQL.Append("</TradeNetMessage>")
        Next

        sbSQL.Append("</DeclarationReport>")

        ' Shared output path; the directory string must end with a separator for the file to land
        ' inside it.
        Dim strPath As String = CalnoRixRegReader.getDatabaseDirectory() & "DeclarationReport.xml"

        ' Any earlier report, including one from a different method, is deleted here.
        If File.Exists(strPath) = True Then
            File.Delete(strPath)
        End If

        ' The new file is written with UTF-8 encoding and closed straight after the single Write
        ' call.
        Dim wrFile As StreamWriter = New StreamWriter(strPath)
        wrFile.Write(sbSQL)
        'close the stream
        wrFile.Close()

    End Sub

#End Region

#Region "CommodityOriginApproval"
    ''' <summary>
    ''' Writes certificate-of-origin approval records using the same tags as writeTNPUPT,
    ''' PermitNumber included. The status is read from a flat TradeNetMessageStatus property, and
    ''' the output replaces any existing DeclarationReport.xml.
    ''' </summary>
    Public Shared Sub writeCOODCI(ByVal objCertificateOfOriginApprovalApprovals As TradEPermit.UC.CertificateOfOriginApprovals, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)

        ' Whole document is built here first, so a failing record leaves the existing file
        ' unchanged.
        Dim sbSQL As New System.Text.StringBuilder
        Dim strValue As String = ""
        Dim intCount As Integer = 0
        Dim sbMobile As New StringBuilder

        Dim strTempRegNo As String
        Dim strProfile As String = ""


        ' Same one-line UTF-8 document with a single DeclarationReport root.
        sbSQL.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
        sbSQL.Append("<DeclarationReport>")


        ' One TradeNetMessage per approval record, in the order the collection enumerates them.
        For Each objCertificateOfOriginApproval As TradEPermit.UC.CertificateOfOriginApproval In objCertificateOfOriginApprovalApprovals
            sbSQL.Append("<TradeNetMessage>")

            strTempRegNo = objCertificateOfOriginApproval.HeaderJobNumber.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<JobNumber>" & strTempRegNo & "</JobNumber>")

            strTempRegNo = objCertificateOfOriginApproval.HeaderUserID.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<UserID>" & strTempRegNo & "</UserID>")

            strTempRegNo = objCertificateOfOriginApproval.HeaderMessageType.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<MessageType>" & strTempRegNo & "</MessageType>")


            strTempRegNo = objCertificateOfOriginApproval.HeaderDeclarationType.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<DeclarationType>" & strTempRegNo & "</DeclarationType>")

            ' PermitNumber sits between DeclarationType and Importer, as in writeTNPUPT. A Nothing
            ' HeaderPermitNumber throws at Replace and abandons the report.
            strTempRegNo = objCertificateOfOriginApproval.HeaderPermitNumber.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<PermitNumber>" & strTempRegNo & "</PermitNumber>")

            strTempRegNo = objCertificateOfOriginApproval.HeaderImporterName.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<Importer>" & strTempRegNo & "</Importer>")


            strTempRegNo = objCertificateOfOriginApproval.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<InMAWBOUCROBLNumber>" & strTempRegNo & "</InMAWBOUCROBLNumber>")

            strTempRegNo = objCertificateOfOriginApproval.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<InHAWBHUCRHBLNumber>" & strTempRegNo & "</InHAWBHUCRHBLNumber>")

            strTempRegNo = objCertificateOfOriginApproval.HeaderInVesselName.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<InVesselName>" & strTempRegNo & "</InVesselName>")

            ' Exporter separates the inbound and outbound fields, so its position must stay
            ' between them.
            strTempRegNo = objCertificateOfOriginApproval.HeaderExporterName.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<Exporter>" & strTempRegNo & "</Exporter>")

            strTempRegNo = objCertificateOfOriginApproval.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<OutMAWBUCROBLNumber>" & strTempRegNo & "</OutMAWBUCROBLNumber>")

            strTempRegNo = objCertificateOfOriginApproval.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<OutHAWBHUCRHBLNumber>" & strTempRegNo & "</OutHAWBHUCRHBLNumber>")

            strTempRegNo = objCertificateOfOriginApproval.HeaderOutVesselName.Replace("&", "&amp;").Trim()
            strTempRegNo = strTempRegNo.Replace("""", "&quot;")
            strTempRegNo = strTempRegNo.Replace("'", "&apos;")
            strTempRegNo = strTempRegNo.Replace("<", "&lt;")
            strTempRegNo = strTempRegNo.Replace(">", "&gt;")
            sbSQL.Append("<OutVesselName>" & strTempRegNo & "</OutVesselName>")

            ' Unlike writeCOODEC, the status here is a flat property on the record itself.
            sbSQL.Append("<MessageStatus>" & objCertificateOfOriginApproval.TradeNetMessageStatus & "</MessageStatus>")

            sbSQL.Append("<MessageReference>" & objCertificateOfOriginApproval.HeaderMessageReference & "</MessageReference>")

            sbSQL.Append("</TradeNetMessage>")
        Next

        ' The root is closed only after every approval record has been appended.
        sbSQL.Append("</DeclarationReport>")

        ' Same path as the other three methods, joined without an added separator.
        Dim strPath As String = CalnoRixRegReader.getDatabaseDirectory() & "DeclarationReport.xml"

        ' Deleting first means the file holds only this call's approval records.
        If File.Exists(strPath) = True Then
            File.Delete(strPath)
        End If

        ' The file is opened by path with UTF-8 encoding, written in one call, then closed to
        ' flush the buffered text.
        Dim wrFile As StreamWriter = New StreamWriter(strPath)
        wrFile.Write(sbSQL)
        'close the stream
        wrFile.Close()

    End Sub
#End Region

End Class
