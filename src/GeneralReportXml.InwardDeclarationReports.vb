' Five shared writers turn a collection of inward declaration records into one XML report and save
' it as DeclarationReport.xml in the directory returned by CalnoRixRegReader.getDatabaseDirectory.
' Each writer builds the whole document in a StringBuilder and emits one TradeNetMessage element
' per record, with most header fields trimmed and escaped by the same six-step chain. Only after
' the root is closed does it replace the file on disk. All five write the same path and keep no
' state between calls, so whichever runs last decides the file's content. They differ in the
' record type they walk, where the supplier name and message status are read from, and the
' PermitNumber element that only writeIPTUPT adds.
Imports System.Data.SqlClient
Imports System.Text
Imports TradEPermit.UC
Imports CalnoRix.Utilities
Imports System.IO

Partial Public Class GeneralReportXml

    ''' <summary>
    ''' Walks objInPayments in enumeration order, so messages appear in the report in that order.
    ''' Each header string has Replace called on it directly, so a record whose header value is
    ''' Nothing raises NullReferenceException partway through the loop. Because the file is touched
    ''' only after the loop, such a failure leaves any earlier DeclarationReport.xml untouched.
    ''' </summary>
    Public Shared Sub writeIPTDEC(ByVal objInPayments As InPayments, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)

        ' Create the new, empty document.
        Dim doc As New System.Text.StringBuilder
        Dim strJobNumber As String = ""
        Dim intCount As Integer = 0
        Dim strBuilder As New System.Text.StringBuilder
        Dim strTmp As String
        Dim strLocation As String = ""


        ' The declaration promises UTF-8, and the StreamWriter opened below with only a path
        ' writes UTF-8 by default, so the bytes match. No line breaks or indentation are appended
        ' anywhere, so the whole report is written as a single line of text.
        doc.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
        ' The root is opened before the loop and closed after it, so an empty collection still
        ' produces a well-formed file holding only the declaration and an empty DeclarationReport
        ' element, and that file still replaces the previous one.
        doc.Append("<DeclarationReport>")

        For Each objInPayment As InPayment In objInPayments

            ' Each record becomes one TradeNetMessage whose children always appear in the order
            ' written below. A reader that depends on element position must be changed together
            ' with this sequence.
            doc.Append("<TradeNetMessage>")
            ' The ampersand must be replaced first. Each later replacement adds an ampersand
            ' of its own, so doing this step last would turn "<" into "&amp;lt;" instead of
            ' "&lt;". Trim can sit anywhere in the chain because it only strips whitespace and
            ' never touches the escaped characters.
            strTmp = objInPayment.HeaderJobNumber.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            ' Worked example: a job number of "  A&B <7> " becomes "A&amp;B <7>" after the
            ' ampersand and Trim steps. It then becomes "A&amp;B &lt;7&gt;" after the last two
            ' steps, since the quote and apostrophe replacements find nothing.
            strTmp = strTmp.Replace("""", "&quot;")
            ' Escaping both quote characters makes the value valid either as element text or
            ' inside a quoted attribute. The six steps are repeated verbatim for every escaped
            ' field in all five methods, so a change to the rule must be made in each copy.
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            ' The trimmed, escaped value goes between the tags. An empty or all-whitespace header
            ' yields an empty element such as <JobNumber></JobNumber>, never an omitted one, so
            ' every message keeps the same set of children.
            doc.Append("<JobNumber>" & strTmp & "</JobNumber>")

            strTmp = objInPayment.HeaderUserID.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            ' The UserID element comes from the record's own HeaderUserID, not from the strUserID
            ' argument, so records created by different users keep their own value in the report.
            doc.Append("<UserID>" & strTmp & "</UserID>")

            strTmp = objInPayment.HeaderMessageType.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            ' MessageType is likewise read per record from HeaderMessageType rather than from the
            ' strMessageType argument, so a collection mixing message types reports each one as
            ' stored.
            doc.Append("<MessageType>" & strTmp & "</MessageType>")

            strTmp = objInPayment.HeaderDeclarationType.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<DeclarationType>" & strTmp & "</DeclarationType>")

            strTmp = objInPayment.HeaderSupplierManufacturerName.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<SupplierManufacturerName>" & strTmp & "</SupplierManufacturerName>")

            strTmp = objInPayment.HeaderImporterName.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            ' The element is named Importer, and later Exporter, rather than after the
            ' HeaderImporterName and HeaderExporterName properties it is filled from. Anything
            ' consuming the report must look for these element names.
            doc.Append("<Importer>" & strTmp & "</Importer>")

            strTmp = objInPayment.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<InMAWBOUCROBLNumber>" & strTmp & "</InMAWBOUCROBLNumber>")

            strTmp = objInPayment.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<InHAWBHUCRHBLNumber>" & strTmp & "</InHAWBHUCRHBLNumber>")

            strTmp = objInPayment.HeaderInVesselName.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<InVesselName>" & strTmp & "</InVesselName>")

            strTmp = objInPayment.HeaderExporterName.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<Exporter>" & strTmp & "</Exporter>")

            strTmp = objInPayment.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            ' The element is spelled OutMAWBUCROBLNumber while the property read is
            ' HeaderOutMAWBOUCROBLNumber, and the inward counterpart above keeps both spellings
            ' equal. Readers of the file must match exactly these tag names.
            doc.Append("<OutMAWBUCROBLNumber>" & strTmp & "</OutMAWBUCROBLNumber>")

            strTmp = objInPayment.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<OutHAWBHUCRHBLNumber>" & strTmp & "</OutHAWBHUCRHBLNumber>")

            strTmp = objInPayment.HeaderOutVesselName.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<OutVesselName>" & strTmp & "</OutVesselName>")

            ' Status is reached through the record's TradeNetMessage object, so that object must
            ' be set for every record. The & operator turns the status into its string form, and
            ' that text skips the escape chain, so it is written exactly as the conversion renders
            ' it.
            doc.Append("<MessageStatus>" & objInPayment.TradeNetMessage.MessageStatus & "</MessageStatus>")

            ' The reference is appended as it stands, with neither Trim nor the replace chain, so
            ' its text reaches the file unchanged, surrounding whitespace included.
            doc.Append("<MessageReference>" + objInPayment.HeaderMessageReference + "</MessageReference>")

            doc.Append("</TradeNetMessage>")
        Next

        ' The root is closed only after every record is added, so the complete document exists in
        ' memory before the file on disk is deleted or rewritten.
        doc.Append("</DeclarationReport>")

        ' The file name is joined straight onto the directory string with no separator added. That
        ' string must already end with a path separator, or the name merges with the last folder
        ' name and the file lands one level up.
        Dim path As String = CalnoRix.Utilities.CalnoRixRegReader.getDatabaseDirectory & "DeclarationReport.xml"
        ' Deleting first means each call replaces the report wholesale. If opening the writer
        ' below then fails, no report file remains at all.
        If File.Exists(path) = True Then
            File.Delete(path)
        End If
        ' Opening a StreamWriter with only a path creates the file, writes UTF-8 without a byte
        ' order mark, and holds the file open until Close.
        Dim fs As New StreamWriter(path)
        fs.Write(doc)
        ' Close flushes the buffered text to disk and releases the handle. Until it runs, the file
        ' may hold only part of the report, and another writer here could not delete or reopen the
        ' same path.
        fs.Close()

    End Sub

    ''' <summary>
    ''' Builds the same report layout from InPaymentUpdate records. Most headers come from the
    ''' update itself, the supplier name comes from its linked InPayment, and the status comes from
    ''' the update's TradeNetMessageStatus property.
    ''' </summary>
    Public Shared Sub writeIPTUPD(ByVal objInPaymentUpdates As InPaymentUpdates, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)

        ' Create the new, empty document.
        Dim doc As New System.Text.StringBuilder
        Dim strJobNumber As String = ""
        Dim intCount As Integer = 0
        Dim strBuilder As New System.Text.StringBuilder
        Dim strTmp As String
        Dim strLocation As String = ""

        doc.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
        ' As in writeIPTDEC, the root stays open across the loop, so an empty update collection
        ' still yields a valid, empty report that overwrites the previous file.
        doc.Append("<DeclarationReport>")

        For Each objInPaymentUpdate As InPaymentUpdate In objInPaymentUpdates

            ' Headers are escaped with the same ampersand-first chain and the same element order
            ' as writeIPTDEC, so messages from both writers share one shape.
            doc.Append("<TradeNetMessage>")
            strTmp = objInPaymentUpdate.HeaderJobNumber.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<JobNumber>" & strTmp & "</JobNumber>")

            strTmp = objInPaymentUpdate.HeaderUserID.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<UserID>" & strTmp & "</UserID>")

            strTmp = objInPaymentUpdate.HeaderMessageType.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<MessageType>" & strTmp & "</MessageType>")

            strTmp = objInPaymentUpdate.HeaderDeclarationType.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<DeclarationType>" & strTmp & "</DeclarationType>")

            ' Only this value is read through the update's InPayment reference. If that reference
            ' is Nothing, the method throws here, before anything is deleted or written on disk.
            strTmp = objInPaymentUpdate.InPayment.HeaderSupplierManufacturerName.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<SupplierManufacturerName>" & strTmp & "</SupplierManufacturerName>")

            strTmp = objInPaymentUpdate.HeaderImporterName.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<Importer>" & strTmp & "</Importer>")

            strTmp = objInPaymentUpdate.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<InMAWBOUCROBLNumber>" & strTmp & "</InMAWBOUCROBLNumber>")

            strTmp = objInPaymentUpdate.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<InHAWBHUCRHBLNumber>" & strTmp & "</InHAWBHUCRHBLNumber>")

            strTmp = objInPaymentUpdate.HeaderInVesselName.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<InVesselName>" & strTmp & "</InVesselName>")

            strTmp = objInPaymentUpdate.HeaderExporterName.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<Exporter>" & strTmp & "</Exporter>")

            strTmp = objInPaymentUpdate.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<OutMAWBUCROBLNumber>" & strTmp & "</OutMAWBUCROBLNumber>")

            strTmp = objInPaymentUpdate.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<OutHAWBHUCRHBLNumber>" & strTmp & "</OutHAWBHUCRHBLNumber>")

            strTmp = objInPaymentUpdate.HeaderOutVesselName.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<OutVesselName>" & strTmp & "</OutVesselName>")

            ' Status comes from the update's own TradeNetMessageStatus property, not from a nested
            ' TradeNetMessage object as in the declaration writers. It is converted by & and
            ' bypasses escaping.
            doc.Append("<MessageStatus>" & objInPaymentUpdate.TradeNetMessageStatus & "</MessageStatus>")

            ' Appended unchanged, like the reference in writeIPTDEC.
            doc.Append("<MessageReference>" + objInPaymentUpdate.HeaderMessageReference + "</MessageReference>")

            doc.Append("</TradeNetMessage>")
        Next

        doc.Append("</DeclarationReport>")

        ' Same shared path as the other writers, so running this after writeIPTDEC replaces that
        ' report instead of adding to it.
        Dim path As String = CalnoRix.Utilities.CalnoRixRegReader.getDatabaseDirectory & "DeclarationReport.xml"
        If File.Exists(path) = True Then
            File.Delete(path)
        End If
        Dim fs As New StreamWriter(path)
        fs.Write(doc)
        fs.Close()

    End Sub

    ''' <summary>
    ''' Builds the report from InPaymentUpdatePermit records. It follows the update writer's sources
    ''' for the supplier name and status, and it is the only writer here that emits a PermitNumber
    ''' element.
    ''' </summary>
    Public Shared Sub writeIPTUPT(ByVal objInPaymentUpdatePermits As InPaymentUpdatePermits, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)

        ' Create the new, empty document.
        Dim doc As New System.Text.StringBuilder
        Dim strJobNumber As String = ""
        Dim intCount As Integer = 0
        Dim strBuilder As New System.Text.StringBuilder
        Dim strTmp As String
        Dim strLocation As String = ""

        doc.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
        doc.Append("<DeclarationReport>")

        ' Records are emitted in the collection's enumeration order, one TradeNetMessage each.
        For Each objInPaymentUpdatePermit As InPaymentUpdatePermit In objInPaymentUpdatePermits

            doc.Append("<TradeNetMessage>")
            strTmp = objInPaymentUpdatePermit.HeaderJobNumber.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<JobNumber>" & strTmp & "</JobNumber>")

            strTmp = objInPaymentUpdatePermit.HeaderUserID.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<UserID>" & strTmp & "</UserID>")

            strTmp = objInPaymentUpdatePermit.HeaderMessageType.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<MessageType>" & strTmp & "</MessageType>")

            strTmp = objInPaymentUpdatePermit.HeaderDeclarationType.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<DeclarationType>" & strTmp & "</DeclarationType>")

            ' PermitNumber sits between DeclarationType and SupplierManufacturerName. Messages
            ' from this writer therefore have one more child than the others, and every later
            ' element moves one position down.
            strTmp = objInPaymentUpdatePermit.HeaderPermitNumber.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<PermitNumber>" & strTmp & "</PermitNumber>")

            ' The supplier name is read through the permit record's InPayment reference, which
            ' must be set. Every other header is read from the permit record directly.
            strTmp = objInPaymentUpdatePermit.InPayment.HeaderSupplierManufacturerName.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<SupplierManufacturerName>" & strTmp & "</SupplierManufacturerName>")

            strTmp = objInPaymentUpdatePermit.HeaderImporterName.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<Importer>" & strTmp & "</Importer>")

            strTmp = objInPaymentUpdatePermit.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<InMAWBOUCROBLNumber>" & strTmp & "</InMAWBOUCROBLNumber>")

            strTmp = objInPaymentUpdatePermit.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<InHAWBHUCRHBLNumber>" & strTmp & "</InHAWBHUCRHBLNumber>")

            strTmp = objInPaymentUpdatePermit.HeaderInVesselName.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<InVesselName>" & strTmp & "</InVesselName>")

            strTmp = objInPaymentUpdatePermit.HeaderExporterName.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<Exporter>" & strTmp & "</Exporter>")

            strTmp = objInPaymentUpdatePermit.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<OutMAWBUCROBLNumber>" & strTmp & "</OutMAWBUCROBLNumber>")

            strTmp = objInPaymentUpdatePermit.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<OutHAWBHUCRHBLNumber>" & strTmp & "</OutHAWBHUCRHBLNumber>")

            strTmp = objInPaymentUpdatePermit.HeaderOutVesselName.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<OutVesselName>" & strTmp & "</OutVesselName>")

            ' Status is taken from TradeNetMessageStatus, converted by & and written without
            ' escaping.
            doc.Append("<MessageStatus>" & objInPaymentUpdatePermit.TradeNetMessageStatus & "</MessageStatus>")

            ' Written without Trim or escaping, so the stored reference text appears exactly as
            ' held.
            doc.Append("<MessageReference>" + objInPaymentUpdatePermit.HeaderMessageReference + "</MessageReference>")

            doc.Append("</TradeNetMessage>")
        Next

        doc.Append("</DeclarationReport>")

        ' The file is replaced only after the full permit report is built, and it overwrites
        ' whatever any other writer here produced last.
        Dim path As String = CalnoRix.Utilities.CalnoRixRegReader.getDatabaseDirectory & "DeclarationReport.xml"
        If File.Exists(path) = True Then
            File.Delete(path)
        End If
        Dim fs As New StreamWriter(path)
        fs.Write(doc)
        fs.Close()

    End Sub
    ''' <summary>
    ''' Counterpart of writeIPTDEC for InNonPayment records. Every field, including the status read
    ''' through TradeNetMessage, is gathered the same way and produces identical element names, so a
    ''' reader cannot tell these messages from payment ones by structure alone.
    ''' </summary>
    Public Shared Sub writeINPDEC(ByVal objInNonPayments As InNonPayments, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)

        ' Create the new, empty document.
        Dim doc As New System.Text.StringBuilder
        Dim strJobNumber As String = ""
        Dim intCount As Integer = 0
        Dim strBuilder As New System.Text.StringBuilder
        Dim strTmp As String
        Dim strLocation As String = ""

        doc.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
        doc.Append("<DeclarationReport>")

        ' Enumeration order of objInNonPayments fixes the order of messages in the file.
        For Each objInNonpayment As InNonPayment In objInNonPayments

            doc.Append("<TradeNetMessage>")
            ' Each header is escaped ampersand first, then trimmed, then quotes and angle brackets
            ' replaced, as in writeIPTDEC. A Nothing header throws before the file is touched.
            strTmp = objInNonpayment.HeaderJobNumber.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<JobNumber>" & strTmp & "</JobNumber>")

            strTmp = objInNonpayment.HeaderUserID.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<UserID>" & strTmp & "</UserID>")

            strTmp = objInNonpayment.HeaderMessageType.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<MessageType>" & strTmp & "</MessageType>")

            strTmp = objInNonpayment.HeaderDeclarationType.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<DeclarationType>" & strTmp & "</DeclarationType>")

            strTmp = objInNonpayment.HeaderSupplierManufacturerName.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<SupplierManufacturerName>" & strTmp & "</SupplierManufacturerName>")

            strTmp = objInNonpayment.HeaderImporterName.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<Importer>" & strTmp & "</Importer>")

            strTmp = objInNonpayment.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<InMAWBOUCROBLNumber>" & strTmp & "</InMAWBOUCROBLNumber>")

            strTmp = objInNonpayment.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<InHAWBHUCRHBLNumber>" & strTmp & "</InHAWBHUCRHBLNumber>")

            strTmp = objInNonpayment.HeaderInVesselName.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<InVesselName>" & strTmp & "</InVesselName>")

            strTmp = objInNonpayment.HeaderExporterName.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<Exporter>" & strTmp & "</Exporter>")

            strTmp = objInNonpayment.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<OutMAWBUCROBLNumber>" & strTmp & "</OutMAWBUCROBLNumber>")

            strTmp = objInNonpayment.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<OutHAWBHUCRHBLNumber>" & strTmp & "</OutHAWBHUCRHBLNumber>")

            strTmp = objInNonpayment.HeaderOutVesselName.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<OutVesselName>" & strTmp & "</OutVesselName>")

            ' Status is read through the record's TradeNetMessage object, which must be set. It is
            ' not escaped.
            doc.Append("<MessageStatus>" & objInNonpayment.TradeNetMessage.MessageStatus & "</MessageStatus>")

            ' The reference is appended unchanged.
            doc.Append("<MessageReference>" + objInNonpayment.HeaderMessageReference + "</MessageReference>")

            doc.Append("</TradeNetMessage>")
        Next

        doc.Append("</DeclarationReport>")

        ' The directory string must end with a separator, and the shared file name means this
        ' report replaces any other writer's output.
        Dim path As String = CalnoRix.Utilities.CalnoRixRegReader.getDatabaseDirectory & "DeclarationReport.xml"
        If File.Exists(path) = True Then
            File.Delete(path)
        End If
        Dim fs As New StreamWriter(path)
        fs.Write(doc)
        fs.Close()

    End Sub
    ''' <summary>
    ''' Counterpart of writeIPTUPD for InNonPaymentUpdate records. The supplier name comes from the
    ''' linked InNonPayment, and the status from the update's TradeNetMessageStatus.
    ''' </summary>
    Public Shared Sub writeINPUPD(ByVal objInNonPaymentUpdates As InNonPaymentUpdates, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)

        ' Create the new, empty document.
        Dim doc As New System.Text.StringBuilder
        Dim strJobNumber As String = ""
        Dim intCount As Integer = 0
        Dim strBuilder As New System.Text.StringBuilder
        Dim strTmp As String
        Dim strLocation As String = ""

        doc.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
        doc.Append("<DeclarationReport>")

        ' One TradeNetMessage per update, in the collection's enumeration order. An empty
        ' collection still yields an empty root element.
        For Each objInNonPaymentUpdate As InNonPaymentUpdate In objInNonPaymentUpdates

            doc.Append("<TradeNetMessage>")
            strTmp = objInNonPaymentUpdate.HeaderJobNumber.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<JobNumber>" & strTmp & "</JobNumber>")

            strTmp = objInNonPaymentUpdate.HeaderUserID.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<UserID>" & strTmp & "</UserID>")

            strTmp = objInNonPaymentUpdate.HeaderMessageType.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<MessageType>" & strTmp & "</MessageType>")

            strTmp = objInNonPaymentUpdate.HeaderDeclarationType.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<DeclarationType>" & strTmp & "</DeclarationType>")

            ' This is the only value read through the InNonPayment reference. A Nothing reference
            ' raises an exception here, leaving the existing file as it was.
            strTmp = objInNonPaymentUpdate.InNonPayment.HeaderSupplierManufacturerName.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<SupplierManufacturerName>" & strTmp & "</SupplierManufacturerName>")

            strTmp = objInNonPaymentUpdate.HeaderImporterName.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<Importer>" & strTmp & "</Importer>")

            strTmp = objInNonPaymentUpdate.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<InMAWBOUCROBLNumber>" & strTmp & "</InMAWBOUCROBLNumber>")

            strTmp = objInNonPaymentUpdate.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<InHAWBHUCRHBLNumber>" & strTmp & "</InHAWBHUCRHBLNumber>")

            strTmp = objInNonPaymentUpdate.HeaderInVesselName.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<InVesselName>" & strTmp & "</InVesselName>")

            strTmp = objInNonPaymentUpdate.HeaderExporterName.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<Exporter>" & strTmp & "</Exporter>")

            strTmp = objInNonPaymentUpdate.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<OutMAWBUCROBLNumber>" & strTmp & "</OutMAWBUCROBLNumber>")

            strTmp = objInNonPaymentUpdate.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<OutHAWBHUCRHBLNumber>" & strTmp & "</OutHAWBHUCRHBLNumber>")

            strTmp = objInNonPaymentUpdate.HeaderOutVesselName.Replace("&", "&amp;")
            strTmp = strTmp.Trim()
            strTmp = strTmp.Replace("""", "&quot;")
            strTmp = strTmp.Replace("'", "&apos;")
            strTmp = strTmp.Replace("<", "&lt;")
            strTmp = strTmp.Replace(">", "&gt;")
            doc.Append("<OutVesselName>" & strTmp & "</OutVesselName>")

            ' Status comes from TradeNetMessageStatus, converted by & and not escaped.
            doc.Append("<MessageStatus>" & objInNonPaymentUpdate.TradeNetMessageStatus & "</MessageStatus>")

            ' Written as it stands, with no Trim or replacements.
            doc.Append("<MessageReference>" + objInNonPaymentUpdate.HeaderMessageReference + "</MessageReference>")

            doc.Append("</TradeNetMessage>")
        Next

        doc.Append("</DeclarationReport>")

        ' Same shared output path as the four other writers, so the directory string must end with
        ' a separator.
        Dim path As String = CalnoRix.Utilities.CalnoRixRegReader.getDatabaseDirectory & "DeclarationReport.xml"
        If File.Exists(path) = True Then
            File.Delete(path)
        End If
        ' The writer opens the freshly deleted path, writes the single-line report, and Close
        ' flushes it to disk and releases the file.
        Dim fs As New StreamWriter(path)
        fs.Write(doc)
        fs.Close()

    End Sub

End Class
