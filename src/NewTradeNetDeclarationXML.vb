Imports CalnoRix.Utilities
Imports TradEPermit.UC

''' <summary>
''' Builds the TradeNet declaration XML for submission, and the local XML data files used by printed
''' reports. Every method writes its whole document to one file, replacing any earlier file with the
''' same path.
''' </summary>
Public Class NewTradeNetDeclarationXML

    ''' <summary>
    ''' Writes one submission file for a batch of messages. Each message is reloaded by job number,
    ''' CR number and user ID, then serialised by the writer for its type. Messages appear in
    ''' collection order, one InboundMessage each.
    ''' </summary>
    Public Shared Sub WriteNewTradeNetDeclaration( _
                                ByVal strVer As String _
                                , ByVal strSenderID As String _
                                , ByVal strRecipientID As String _
                                , ByVal intTotalNumberOfDeclaration As Integer _
                                , ByVal objTradeNetMessages As TradeNetMessages _
                                , ByVal strFileName As String _
                                , ByVal strContentID As String)

        ' The whole submission is built up in this StringBuilder and reaches disk only in the last
        ' few steps, so the order of the Append calls is exactly the order of elements in
        ' send.xml.
        Dim sb As New System.Text.StringBuilder

        ' The dateTime attribute is year, then month, day, hour and minute each padded to two
        ' digits, so the value always has 12 characters. For example, month 3 becomes "03" and
        ' minute 5 becomes "05". instanceIdentifier carries strContentID exactly as given.
        sb.Append("<?xml version=""1.0"" encoding=""UTF-8""?>" & _
        "<TradenetDeclaration xmlns=""urn:crimsonlogic:tn:schema:xsd:TradenetDeclaration"" xmlns:cbc=""urn:crimsonlogic:tn:schema:xsd:CommonBasicComponents-2"" xmlns:cac=""urn:crimsonlogic:tn:schema:xsd:CommonAggregateComponents-2"" xmlns:inp=""urn:crimsonlogic:tn:schema:xsd:InNonPayment"" xmlns:ipt=""urn:crimsonlogic:tn:schema:xsd:InPayment"" xmlns:out=""urn:crimsonlogic:tn:schema:xsd:OutwardDeclaration"" xmlns:tnp=""urn:crimsonlogic:tn:schema:xsd:TranshipmentMovement"" xmlns:coo=""urn:crimsonlogic:tn:schema:xsd:CertificateOfOrigin"" dateTime=""" & System.DateTime.Now.Year & Format(System.DateTime.Now.Month, "00") & Format(System.DateTime.Now.Day, "00") & Format(System.DateTime.Now.Hour, "00") & Format(System.DateTime.Now.Minute, "00") & """ instanceIdentifier=""" & strContentID & """>")

        ' Values go between the tags exactly as passed. They must not contain characters that XML
        ' requires to be escaped, such as < or &, or the file will not parse.
        sb.Append("<cbc:MessageVersion>" & strVer & "</cbc:MessageVersion>" & _
            "<cbc:SenderID>" & strSenderID & "</cbc:SenderID>" & _
            "<cbc:RecipientID>" & strRecipientID & "</cbc:RecipientID>" & _
            "<cbc:TotalNumberOfDeclaration>" & objTradeNetMessages.Count & "</cbc:TotalNumberOfDeclaration>")

        ' The loop walks objTradeNetMessages in the collection's own order. For an empty
        ' collection the body never runs, so the file still gets the root element and the four
        ' header elements, with TotalNumberOfDeclaration written as 0 and no InboundMessage at
        ' all.
        For Each objTradeNetMessage As TradeNetMessage In objTradeNetMessages
            ' The opening tag is added before the type test and the closing tag after it. That way
            ' each message produces exactly one InboundMessage pair, whichever branch runs or if
            ' none does.
            sb.Append("<InboundMessage>")

            ' There is no Case Else. A message type not listed here still gets an empty
            ' InboundMessage element, and it is still counted in TotalNumberOfDeclaration.
            Select Case objTradeNetMessage.MessageType
                ' Each declaration case takes the same three steps. It constructs the object with
                ' job number, CR number, user ID and the type code, calls LoadRecord with those
                ' same four values, and appends the string that the matching writer returns for
                ' the loaded object.
                Case "IPTDEC"
                    Dim objInPayment As New InPayment(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "IPTDEC")
                    objInPayment.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "IPTDEC")
                    ' WriteInPayment gets the object after LoadRecord has run, so whatever
                    ' LoadRecord filled in is what gets serialised. Its returned fragment lands
                    ' inside the InboundMessage opened above.
                    sb.Append(InPaymentXML.WriteInPayment(objInPayment))
                ' INPDEC follows the same steps as IPTDEC. Only the classes change: InNonPayment
                ' holds the data and InNonPaymentXML produces the fragment.
                Case "INPDEC"
                    Dim objInNonPayment As New InNonPayment(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "INPDEC")
                    objInNonPayment.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "INPDEC")
                    sb.Append(InNonPaymentXML.WriteInNonPayment(objInNonPayment))
                ' OUTDEC loads an Outward object and serialises it with OutwardXML. The type
                ' string passed to both the constructor and LoadRecord is the same literal as the
                ' case label.
                Case "OUTDEC"
                    Dim objOutward As New Outward(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "OUTDEC")
                    objOutward.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "OUTDEC")
                    sb.Append(OutwardXML.WriteOutward(objOutward))
                ' TNPDEC uses TranshipmentMovement and its own writer. Every case here passes its
                ' case label as the type argument, and a new case needs the same literal in the
                ' constructor and in LoadRecord to follow that pattern.
                Case "TNPDEC"
                    Dim objTranshipmentMovement As New TranshipmentMovement(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "TNPDEC")
                    objTranshipmentMovement.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "TNPDEC")
                    sb.Append(TranshipmentMovementXML.WriteTranshipmentMovement(objTranshipmentMovement))
                ' COODEC loads a CertificateOfOrigin and appends the CertificateOfOriginXML
                ' fragment. No update case for it appears in this Select.
                Case "COODEC"
                    Dim objCertificateOfOrigin As New CertificateOfOrigin(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "COODEC")
                    objCertificateOfOrigin.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "COODEC")
                    sb.Append(CertificateOfOriginXML.WriteCertificateOfOrigin(objCertificateOfOrigin))
                ' Update cases build an object that the code reads through two members: the update
                ' record, which holds UpdateIndicatorCode, and the declaration it belongs to,
                ' which holds Header, Parties and the other sections. IPTUPD is the only case
                ' whose constructor gets a fifth argument, an empty string.
                Case "IPTUPD"
                    Dim objInPaymentUpdate As New InPaymentUpdate(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "IPTUPD", "")
                    objInPaymentUpdate.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "IPTUPD")

                    ' A cancellation ("CNL") sends only the update data, the header and the first
                    ' party of the loaded declaration. The declaration must have at least one
                    ' party, or Item(0) fails.
                    If objInPaymentUpdate.InPaymentUpdate.UpdateIndicatorCode = "CNL" Then
                        ' The header and the first party come from the declaration side of the
                        ' loaded object. The update record is passed separately as the first
                        ' argument. For example, a CNL update whose declaration has two parties
                        ' sends only the party at index 0.
                        sb.Append(InPaymentUpdateXML.WriteInPaymentUpdate(objInPaymentUpdate.InPaymentUpdate _
                                                                           , objInPaymentUpdate.InPayment.Header _
                                                                           , objInPaymentUpdate.InPayment.Parties.Item(0)))
                    ElseIf objInPaymentUpdate.InPaymentUpdate.UpdateIndicatorCode = "FRF" Or _
                        objInPaymentUpdate.InPaymentUpdate.UpdateIndicatorCode = "PRG" Or _
                        objInPaymentUpdate.InPaymentUpdate.UpdateIndicatorCode = "PRS" Then
                        ' FRF, PRG and PRS also send supporting document references, items and
                        ' summary, but still only the first party.
                        sb.Append(InPaymentUpdateXML.WriteInPaymentUpdate(objInPaymentUpdate.InPaymentUpdate _
                                                                           , objInPaymentUpdate.InPayment.Header _
                                                                           , objInPaymentUpdate.InPayment.Parties.Item(0) _
                                                                           , objInPaymentUpdate.InPayment.SupportingDocRefs _
                                                                           , objInPaymentUpdate.InPayment.Items _
                                                                           , objInPaymentUpdate.InPayment.Summary))
                    Else
                        ' Any other indicator code goes to the overload that takes the whole
                        ' update object.
                        sb.Append(InPaymentUpdateXML.WriteInPaymentUpdate(objInPaymentUpdate))
                    End If
                ' INPUPD has only two routes. There is no FRF, PRG or PRS branch as there is for
                ' IPTUPD, so if a non-payment update carries one of those codes, it goes to the
                ' whole-object overload.
                Case "INPUPD"
                    Dim objInNonPaymentUpdate As New InNonPaymentUpdate(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "INPUPD")
                    objInNonPaymentUpdate.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "INPUPD")

                    ' A cancellation sends only the update data, the header and the first party,
                    ' so at least one party must be loaded. Every other indicator code sends the
                    ' whole update object.
                    If objInNonPaymentUpdate.InNonPaymentUpdate.UpdateIndicatorCode = "CNL" Then
                        ' The three-argument overload is used only when the code equals "CNL". A
                        ' value that differs in any character, such as "CNL " with a trailing
                        ' space, does not match and goes to the Else branch instead.
                        sb.Append(InNonPaymentUpdateXML.WriteInNonPaymentUpdate(objInNonPaymentUpdate.InNonPaymentUpdate _
                                                                           , objInNonPaymentUpdate.InNonPayment.Header _
                                                                           , objInNonPaymentUpdate.InNonPayment.Parties.Item(0)))
                    Else
                        ' The whole-object overload gets the loaded InNonPaymentUpdate instance
                        ' itself. Which parts of the declaration it writes is up to that writer,
                        ' not this method.
                        sb.Append(InNonPaymentUpdateXML.WriteInNonPaymentUpdate(objInNonPaymentUpdate))
                    End If

                ' OUTUPD works like INPUPD: a test for CNL with a whole-object fallback, and
                ' Outward as the declaration side of the loaded object.
                Case "OUTUPD"
                    Dim objOutwardUpdate As New OutwardUpdate(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "OUTUPD")
                    objOutwardUpdate.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "OUTUPD")

                    ' A cancellation sends only the update data, the header and the first party,
                    ' so at least one party must be loaded. Every other indicator code sends the
                    ' whole update object.
                    If objOutwardUpdate.OutwardUpdate.UpdateIndicatorCode = "CNL" Then
                        ' For CNL the writer gets the OutwardUpdate record, the Outward header and
                        ' Parties.Item(0). Any further parties in the collection are not part of
                        ' this fragment.
                        sb.Append(OutwardUpdateXML.WriteOutwardUpdate(objOutwardUpdate.OutwardUpdate _
                                                                           , objOutwardUpdate.Outward.Header _
                                                                           , objOutwardUpdate.Outward.Parties.Item(0)))
                    Else
                        ' Outward updates with any code other than CNL pass the loaded
                        ' OutwardUpdate object as a whole.
                        sb.Append(OutwardUpdateXML.WriteOutwardUpdate(objOutwardUpdate))
                    End If

                ' TNPUPD splits two ways like INPUPD and OUTUPD, with TranshipmentMovement as the
                ' declaration side of the loaded object.
                Case "TNPUPD"
                    Dim objTranshipmentMovementUpdate As New TranshipmentMovementUpdate(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "TNPUPD")
                    objTranshipmentMovementUpdate.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "TNPUPD")

                    ' A cancellation sends only the update data, the header and the first party,
                    ' so at least one party must be loaded. Every other indicator code sends the
                    ' whole update object.
                    If objTranshipmentMovementUpdate.TranshipmentMovementUpdate.UpdateIndicatorCode = "CNL" Then
                        ' The cancellation fragment is built from the update record, the
                        ' transhipment header and the first party only.
                        sb.Append(TranshipmentMovementUpdateXML.WriteTranshipmentMovementUpdate(objTranshipmentMovementUpdate.TranshipmentMovementUpdate _
                                                                           , objTranshipmentMovementUpdate.TranshipmentMovement.Header _
                                                                           , objTranshipmentMovementUpdate.TranshipmentMovement.Parties.Item(0)))
                    Else
                        ' Every other transhipment update code hands the whole loaded object to
                        ' the writer.
                        sb.Append(TranshipmentMovementUpdateXML.WriteTranshipmentMovementUpdate(objTranshipmentMovementUpdate))
                    End If
            End Select

            ' Closing the wrapper after End Select keeps the tags balanced even for an
            ' unrecognised type, which then produces just "<InboundMessage></InboundMessage>".
            sb.Append("</InboundMessage>")
        Next

        ' The whole document is built in memory before the old file is touched. If loading or
        ' serialising a message fails, the previous file is left in place.
        sb.Append("</TradenetDeclaration>")

        ' strFileName is used as a folder. The file is always send.xml inside it, so each call
        ' replaces the previous batch.
        Dim strFilePath As String = strFileName & "\send.xml"

        ' Between this delete and the writer opening the path, no send.xml exists. Anything
        ' watching the folder can see the file disappear and then come back with the new batch.
        ' The folder itself is not created here, so strFileName must already exist.
        If System.IO.File.Exists(strFilePath) = True Then
            System.IO.File.Delete(strFilePath)
        End If

        ' StreamWriter writes UTF-8 by default, which matches the encoding named in the XML
        ' declaration at the top. If the writer's encoding changes, that declaration has to change
        ' with it.
        Dim sr As New System.IO.StreamWriter(strFilePath)

        ' The document goes out as one string in one call. None of the Append calls adds line
        ' breaks or indentation, so the file is a single line of XML.
        sr.Write(sb.ToString())
        ' Close flushes the buffered text. Until it runs, the file on disk may be empty or
        ' incomplete.
        sr.Close()
    End Sub

    ''' <summary>
    ''' Writes a submission file for a single message, named after its job number. The type routing
    ''' and indicator-code rules are the same as in WriteNewTradeNetDeclaration.
    ''' </summary>
    Public Shared Sub WriteNewTradeNetDeclarationWithAttachment( _
                                 ByVal strVer As String _
                                 , ByVal strSenderID As String _
                                 , ByVal strRecipientID As String _
                                 , ByVal intTotalNumberOfDeclaration As Integer _
                                 , ByVal objTradeNetMessage As TradeNetMessage _
                                 , ByVal strFileName As String _
                                 , ByVal strContentID As String)

        ' This builds the same kind of document as the batch writer, but for one message. As
        ' there, nothing touches the disk until the closing root tag has been appended.
        Dim sb As New System.Text.StringBuilder

        ' The root element, namespace declarations and timestamp format are the same as in
        ' send.xml. A file from this method differs only in its header values, its one message and
        ' its name.
        sb.Append("<?xml version=""1.0"" encoding=""UTF-8""?>" & _
            "<TradenetDeclaration xmlns=""urn:crimsonlogic:tn:schema:xsd:TradenetDeclaration"" xmlns:cbc=""urn:crimsonlogic:tn:schema:xsd:CommonBasicComponents-2"" xmlns:cac=""urn:crimsonlogic:tn:schema:xsd:CommonAggregateComponents-2"" xmlns:inp=""urn:crimsonlogic:tn:schema:xsd:InNonPayment"" xmlns:ipt=""urn:crimsonlogic:tn:schema:xsd:InPayment"" xmlns:out=""urn:crimsonlogic:tn:schema:xsd:OutwardDeclaration"" xmlns:tnp=""urn:crimsonlogic:tn:schema:xsd:TranshipmentMovement"" xmlns:coo=""urn:crimsonlogic:tn:schema:xsd:CertificateOfOrigin"" dateTime=""" & System.DateTime.Now.Year & Format(System.DateTime.Now.Month, "00") & Format(System.DateTime.Now.Day, "00") & Format(System.DateTime.Now.Hour, "00") & Format(System.DateTime.Now.Minute, "00") & """ instanceIdentifier=""" & strContentID & """>")

        ' TotalNumberOfDeclaration is taken straight from intTotalNumberOfDeclaration, not
        ' counted, while this document always holds one InboundMessage. For example, a caller
        ' passing 3 gets 3 in the element beside a single message, so the caller decides the
        ' value.
        sb.Append("<cbc:MessageVersion>" & strVer & "</cbc:MessageVersion>" & _
            "<cbc:SenderID>" & strSenderID & "</cbc:SenderID>" & _
            "<cbc:RecipientID>" & strRecipientID & "</cbc:RecipientID>" & _
            "<cbc:TotalNumberOfDeclaration>" & intTotalNumberOfDeclaration & "</cbc:TotalNumberOfDeclaration>")

        ' Only one wrapper is opened here, and the closing tag after End Select balances it
        ' whatever the type.
        sb.Append("<InboundMessage>")

        ' There is no Case Else. For a message type not listed here, the single InboundMessage is
        ' written empty.
        Select Case objTradeNetMessage.MessageType
            ' Each case repeats the construct, LoadRecord and append steps of the batch writer.
            ' Any change to the routing in one method has to be copied into the other, or the two
            ' kinds of file will disagree for the same message.
            Case "IPTDEC"
                Dim objInPayment As New InPayment(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "IPTDEC")
                objInPayment.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "IPTDEC")
                sb.Append(InPaymentXML.WriteInPayment(objInPayment))
            Case "INPDEC"
                Dim objInNonPayment As New InNonPayment(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "INPDEC")
                objInNonPayment.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "INPDEC")
                sb.Append(InNonPaymentXML.WriteInNonPayment(objInNonPayment))
            Case "OUTDEC"
                Dim objOutward As New Outward(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "OUTDEC")
                objOutward.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "OUTDEC")
                sb.Append(OutwardXML.WriteOutward(objOutward))
            Case "TNPDEC"
                Dim objTranshipmentMovement As New TranshipmentMovement(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "TNPDEC")
                objTranshipmentMovement.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "TNPDEC")
                sb.Append(TranshipmentMovementXML.WriteTranshipmentMovement(objTranshipmentMovement))
            Case "COODEC"
                Dim objCertificateOfOrigin As New CertificateOfOrigin(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "COODEC")
                objCertificateOfOrigin.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "COODEC")
                sb.Append(CertificateOfOriginXML.WriteCertificateOfOrigin(objCertificateOfOrigin))
            ' As in the batch writer, IPTUPD is the only update type whose constructor gets the
            ' extra empty-string argument.
            Case "IPTUPD"
                Dim objInPaymentUpdate As New InPaymentUpdate(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "IPTUPD", "")
                objInPaymentUpdate.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "IPTUPD")

                ' The indicator codes are routed the same way as in WriteNewTradeNetDeclaration.
                ' CNL sends header and first party only; FRF, PRG and PRS add documents, items and
                ' summary; anything else sends the whole object.
                If objInPaymentUpdate.InPaymentUpdate.UpdateIndicatorCode = "CNL" Then
                    ' The CNL fragment carries the update record, the InPayment header and the
                    ' party at index 0, so the loaded declaration needs at least one party.
                    sb.Append(InPaymentUpdateXML.WriteInPaymentUpdate(objInPaymentUpdate.InPaymentUpdate _
                                                                           , objInPaymentUpdate.InPayment.Header _
                                                                           , objInPaymentUpdate.InPayment.Parties.Item(0)))
                ElseIf objInPaymentUpdate.InPaymentUpdate.UpdateIndicatorCode = "FRF" Or _
                    objInPaymentUpdate.InPaymentUpdate.UpdateIndicatorCode = "PRG" Or _
                    objInPaymentUpdate.InPaymentUpdate.UpdateIndicatorCode = "PRS" Then
                    ' FRF, PRG and PRS add supporting document references, items and summary to
                    ' the same first-party fragment.
                    sb.Append(InPaymentUpdateXML.WriteInPaymentUpdate(objInPaymentUpdate.InPaymentUpdate _
                                                                           , objInPaymentUpdate.InPayment.Header _
                                                                           , objInPaymentUpdate.InPayment.Parties.Item(0) _
                                                                           , objInPaymentUpdate.InPayment.SupportingDocRefs _
                                                                           , objInPaymentUpdate.InPayment.Items _
                                                                           , objInPaymentUpdate.InPayment.Summary))
                Else
                    ' Any other indicator code hands the whole loaded InPaymentUpdate to its
                    ' writer.
                    sb.Append(InPaymentUpdateXML.WriteInPaymentUpdate(objInPaymentUpdate))
                End If

            ' Non-payment updates here have no FRF, PRG or PRS branch either, so those codes reach
            ' the whole-object overload.
            Case "INPUPD"
                Dim objInNonPaymentUpdate As New InNonPaymentUpdate(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "INPUPD")
                objInNonPaymentUpdate.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "INPUPD")
                ' A cancellation needs at least one loaded party because Item(0) is read. Every
                ' other indicator code sends the whole update object.
                If objInNonPaymentUpdate.InNonPaymentUpdate.UpdateIndicatorCode = "CNL" Then
                    sb.Append(InNonPaymentUpdateXML.WriteInNonPaymentUpdate(objInNonPaymentUpdate.InNonPaymentUpdate _
                                                                       , objInNonPaymentUpdate.InNonPayment.Header _
                                                                       , objInNonPaymentUpdate.InNonPayment.Parties.Item(0)))
                Else
                    sb.Append(InNonPaymentUpdateXML.WriteInNonPaymentUpdate(objInNonPaymentUpdate))
                End If
            ' Outward updates use the same CNL-or-whole-object split as in the batch writer.
            Case "OUTUPD"
                Dim objOutwardUpdate As New OutwardUpdate(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "OUTUPD")
                objOutwardUpdate.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "OUTUPD")

                ' A cancellation needs at least one loaded party because Item(0) is read. Every
                ' other indicator code sends the whole update object.
                If objOutwardUpdate.OutwardUpdate.UpdateIndicatorCode = "CNL" Then
                    sb.Append(OutwardUpdateXML.WriteOutwardUpdate(objOutwardUpdate.OutwardUpdate _
                                                                       , objOutwardUpdate.Outward.Header _
                                                                       , objOutwardUpdate.Outward.Parties.Item(0)))
                Else
                    sb.Append(OutwardUpdateXML.WriteOutwardUpdate(objOutwardUpdate))
                End If
            ' Transhipment updates use the same CNL-or-whole-object split as in the batch writer.
            Case "TNPUPD"
                Dim objTranshipmentMovementUpdate As New TranshipmentMovementUpdate(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "TNPUPD")
                objTranshipmentMovementUpdate.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "TNPUPD")

                ' A cancellation needs at least one loaded party because Item(0) is read. Every
                ' other indicator code sends the whole update object.
                If objTranshipmentMovementUpdate.TranshipmentMovementUpdate.UpdateIndicatorCode = "CNL" Then
                    sb.Append(TranshipmentMovementUpdateXML.WriteTranshipmentMovementUpdate(objTranshipmentMovementUpdate.TranshipmentMovementUpdate _
                                                                       , objTranshipmentMovementUpdate.TranshipmentMovement.Header _
                                                                       , objTranshipmentMovementUpdate.TranshipmentMovement.Parties.Item(0)))
                Else
                    sb.Append(TranshipmentMovementUpdateXML.WriteTranshipmentMovementUpdate(objTranshipmentMovementUpdate))
                End If
        End Select

        ' The single wrapper is closed after the Select whether or not a case matched.
        sb.Append("</InboundMessage>")
        ' With the root closed the document is complete, and only then does the method go on to
        ' the file steps.
        sb.Append("</TradenetDeclaration>")

        ' The file is named after the job number. A resend for the same job replaces its earlier
        ' file, and files for other jobs are left alone.
        Dim strFilePath As String = strFileName & "\" & objTradeNetMessage.JobNumber & ".xml"

        ' Example: strFileName "C:\Out" and job number "J100" give "C:\Out\J100.xml". The job
        ' number is used unchanged, so two messages that share a job number map to the same file,
        ' and the later call wins.
        If System.IO.File.Exists(strFilePath) = True Then
            System.IO.File.Delete(strFilePath)
        End If

        ' StreamWriter creates the file but not its folder. Unlike the report methods below, this
        ' method creates no directory, so strFileName must already exist.
        Dim sr As New System.IO.StreamWriter(strFilePath)

        sr.Write(sb.ToString())
        ' Once Close has run, the job's file holds the complete document with its single
        ' InboundMessage.
        sr.Close()
    End Sub

    ''' <summary>
    ''' Writes the declaration report data. strFilename "Default" means Data.xml; any other value
    ''' names the file inside the database directory.
    ''' </summary>
    Shared Sub WriteNewTradeNetDeclarationReport(ByVal objHeader As TradEPermit.UC.Header _
                                                    , ByVal objHeaderRemarks As TradEPermit.UC.HeaderRemarksS _
                                                    , ByVal objHeaderCustomsProcedureCodes As TradEPermit.UC.HeaderCustomsProcedureCodes _
                                                    , ByVal objCertificate As TradEPermit.UC.Certificate _
                                                    , ByVal objCargo As TradEPermit.UC.Cargo _
                                                    , ByVal objCargoTransportEquipments As TradEPermit.UC.CargoTransportEquipments _
                                                    , ByVal objTransports As TradEPermit.UC.Transports _
                                                    , ByVal objParties As TradEPermit.UC.Parties _
                                                    , ByVal objLicences As TradEPermit.UC.Licences _
                                                    , ByVal objSupportingDocRef As TradEPermit.UC.SupportingDocRefs _
                                                    , ByVal objInvoices As TradEPermit.UC.Invoices _
                                                    , ByVal objItems As TradEPermit.UC.Items _
                                                    , ByVal objSummary As TradEPermit.UC.Summary _
                                                    , ByVal objPermit As TradEPermit.UC.Permit _
                                                    , ByVal strFilename As String)

        ' Each report section comes from its own writer class as a string fragment. This method
        ' only fixes their order, wraps them and chooses the target file.
        Dim sb As New System.Text.StringBuilder

        ' As in the submission files, month, day, hour and minute are each padded to two digits,
        ' so the value always has 12 characters.
        ' In report files instanceIdentifier is always 0.
        sb.Append("<?xml version=""1.0"" encoding=""UTF-8""?>" & _
"<TradenetDeclaration xmlns=""urn:crimsonlogic:tn:schema:xsd:TradenetDeclaration"" xmlns:cbc=""urn:crimsonlogic:tn:schema:xsd:CommonBasicComponents-2"" xmlns:cac=""urn:crimsonlogic:tn:schema:xsd:CommonAggregateComponents-2"" xmlns:inp=""urn:crimsonlogic:tn:schema:xsd:InNonPayment"" xmlns:ipt=""urn:crimsonlogic:tn:schema:xsd:InPayment"" xmlns:out=""urn:crimsonlogic:tn:schema:xsd:OutwardDeclaration"" xmlns:tnp=""urn:crimsonlogic:tn:schema:xsd:TranshipmentMovement"" xmlns:coo=""urn:crimsonlogic:tn:schema:xsd:CertificateOfOrigin"" dateTime=""" & System.DateTime.Now.Year & Format(System.DateTime.Now.Month, "00") & Format(System.DateTime.Now.Day, "00") & Format(System.DateTime.Now.Hour, "00") & Format(System.DateTime.Now.Minute, "00") & """ instanceIdentifier=""" & 0 & """>")

        ' The report wraps all its sections in one InboundMessage, the same wrapper the submission
        ' files use for each message.
        sb.Append("<InboundMessage>")
        ' Sections are written in a fixed order: header, certificate, cargo, transport, parties,
        ' licences, supporting documents, invoices, items, summary, permit, then cancellation. The
        ' other declaration report overloads use the same order.
        sb.Append(HeaderXML.WriteHeaderReport(objHeader, objHeaderRemarks, objHeaderCustomsProcedureCodes))

        ' The certificate section is written from objCertificate for every message type. The COO
        ' check near the end adds a second, header-based certificate block; it does not replace
        ' this one.
        sb.Append(CertificateXML.WriteCertificateReport(objCertificate))

        ' Cargo and its transport equipments go to one writer call, so both feed the same cargo
        ' section.
        sb.Append(CargoXML.WriteCargoReport(objCargo, objCargoTransportEquipments))

        ' The transport section is written from objTransports alone and follows the cargo section.
        sb.Append(TransportXML.WriteTransportReport(objTransports))

        ' PartyXML also receives the header, and ItemXML further down receives the cargo. A change
        ' to either of those objects can alter these sections as well.
        sb.Append(PartyXML.WritePartyReport(objParties, objHeader))

        ' The licence, document, invoice, summary and permit sections each get only their own
        ' collection or object. Only the party and item writers get a second, shared object.
        sb.Append(LicenceXML.WriteLicenceReport(objLicences))

        sb.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReferenceReport(objSupportingDocRef))

        sb.Append(InvoiceXML.WriteInvoiceReport(objInvoices))

        ' The objCargo passed here is the same object written in the cargo section above, and the
        ' item writer receives it as well.
        sb.Append(ItemXML.WriteItemReport(objItems, objCargo))

        sb.Append(SummaryXML.WriteSummaryReport(objSummary))

        ' The permit section is the last of the data sections; only the cancellation section and
        ' the optional COO block come after it.
        sb.Append(PermitXML.WritePermitReport(objPermit))

        ' This overload has no cancellation inputs, so the cancellation section always comes from
        ' WriteCancellationNullReport1.
        sb.Append(CancellationXML.WriteCancellationNullReport1())

        ' The Nothing check has to come first because MessageType is read from objHeader. Only the
        ' first three characters are compared, so any type starting with "COO" adds the
        ' certificate block. A type shorter than three characters simply fails the test.
        If Not objHeader Is Nothing Then
            ' Example: a MessageType of "COODEC" gives "COO" and adds the block, while "OUTDEC"
            ' gives "OUT" and adds nothing.
            If Mid(objHeader.MessageType, 1, 3) = "COO" Then
                ' This block is built from the header alone. objCertificate, already written
                ' above, is not passed to it.
                sb.Append(CertificateXML.WriteCertificateXMLReport(objHeader))
            End If
        End If

        ' The root and InboundMessage are closed together, after the null cancellation section and
        ' the optional COO block.
        sb.Append("</InboundMessage></TradenetDeclaration>")

        ' Only the exact text "Default" selects Data.xml. Any other value is used as the file name
        ' inside the database directory.
        If strFilename = "Default" Then strFilename = "Data.xml"

        ' StreamWriter fails if the folder does not exist, so the database directory is created
        ' first.
        If Not System.IO.Directory.Exists(CalnoRixRegReader.getDatabaseDirectory) Then
            ' Directory.CreateDirectory also creates any missing parent folders, so a deep
            ' database path needs no extra setup.
            System.IO.Directory.CreateDirectory(CalnoRixRegReader.getDatabaseDirectory)
        End If

        ' The directory and the file name are joined with no separator, so getDatabaseDirectory
        ' must already end with one.
        Dim strFilePath As String = CalnoRixRegReader.getDatabaseDirectory & strFilename

        ' Example: with "Default" and a database directory of "D:\Db\", the path is
        ' "D:\Db\Data.xml", while a name such as "Copy.xml" gives "D:\Db\Copy.xml". Either way an
        ' existing file of that name is removed first.
        If System.IO.File.Exists(strFilePath) = True Then
            System.IO.File.Delete(strFilePath)
        End If

        ' The target folder was checked and created just above, so opening the writer does not
        ' depend on the caller having prepared it.
        Dim sr As New System.IO.StreamWriter(strFilePath)

        sr.Write(sb.ToString())
        ' Close flushes the single-line document into the report file.
        sr.Close()
    End Sub

    ''' <summary>
    ''' Same content as the overload above, but always written to Data.xml.
    ''' </summary>
    Shared Sub WriteNewTradeNetDeclarationReport(ByVal objHeader As TradEPermit.UC.Header _
                                                   , ByVal objHeaderRemarks As TradEPermit.UC.HeaderRemarksS _
                                                   , ByVal objHeaderCustomsProcedureCodes As TradEPermit.UC.HeaderCustomsProcedureCodes _
                                                   , ByVal objCertificate As TradEPermit.UC.Certificate _
                                                   , ByVal objCargo As TradEPermit.UC.Cargo _
                                                   , ByVal objCargoTransportEquipments As TradEPermit.UC.CargoTransportEquipments _
                                                   , ByVal objTransports As TradEPermit.UC.Transports _
                                                   , ByVal objParties As TradEPermit.UC.Parties _
                                                   , ByVal objLicences As TradEPermit.UC.Licences _
                                                   , ByVal objSupportingDocRef As TradEPermit.UC.SupportingDocRefs _
                                                   , ByVal objInvoices As TradEPermit.UC.Invoices _
                                                   , ByVal objItems As TradEPermit.UC.Items _
                                                   , ByVal objSummary As TradEPermit.UC.Summary _
                                                   , ByVal objPermit As TradEPermit.UC.Permit)

        ' The body matches the named overload except that the target is fixed. Keeping the two
        ' alike means editing both whenever a section is added or moved.
        Dim sb As New System.Text.StringBuilder

        ' Report files carry the same root, namespaces and timestamp format as submissions, with
        ' instanceIdentifier fixed at 0.
        sb.Append("<?xml version=""1.0"" encoding=""UTF-8""?>" & _
"<TradenetDeclaration xmlns=""urn:crimsonlogic:tn:schema:xsd:TradenetDeclaration"" xmlns:cbc=""urn:crimsonlogic:tn:schema:xsd:CommonBasicComponents-2"" xmlns:cac=""urn:crimsonlogic:tn:schema:xsd:CommonAggregateComponents-2"" xmlns:inp=""urn:crimsonlogic:tn:schema:xsd:InNonPayment"" xmlns:ipt=""urn:crimsonlogic:tn:schema:xsd:InPayment"" xmlns:out=""urn:crimsonlogic:tn:schema:xsd:OutwardDeclaration"" xmlns:tnp=""urn:crimsonlogic:tn:schema:xsd:TranshipmentMovement"" xmlns:coo=""urn:crimsonlogic:tn:schema:xsd:CertificateOfOrigin"" dateTime=""" & System.DateTime.Now.Year & Format(System.DateTime.Now.Month, "00") & Format(System.DateTime.Now.Day, "00") & Format(System.DateTime.Now.Hour, "00") & Format(System.DateTime.Now.Minute, "00") & """ instanceIdentifier=""" & 0 & """>")

        sb.Append("<InboundMessage>")

        ' The header section gets the remarks and customs procedure codes in the same call, as in
        ' the named overload.
        sb.Append(HeaderXML.WriteHeaderReport(objHeader, objHeaderRemarks, objHeaderCustomsProcedureCodes))

        sb.Append(CertificateXML.WriteCertificateReport(objCertificate))

        sb.Append(CargoXML.WriteCargoReport(objCargo, objCargoTransportEquipments))

        sb.Append(TransportXML.WriteTransportReport(objTransports))

        ' Parties again get the header as a second argument, so objHeader feeds the header, party
        ' and COO parts.
        sb.Append(PartyXML.WritePartyReport(objParties, objHeader))

        sb.Append(LicenceXML.WriteLicenceReport(objLicences))

        sb.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReferenceReport(objSupportingDocRef))

        sb.Append(InvoiceXML.WriteInvoiceReport(objInvoices))

        sb.Append(ItemXML.WriteItemReport(objItems, objCargo))

        sb.Append(SummaryXML.WriteSummaryReport(objSummary))

        sb.Append(PermitXML.WritePermitReport(objPermit))

        ' This overload also writes the null cancellation section, because it takes no
        ' cancellation inputs.
        sb.Append(CancellationXML.WriteCancellationNullReport1())

        ' The COO test is the same as in the named overload: a Nothing check first, then the first
        ' three characters of MessageType.
        If Not objHeader Is Nothing Then
            If Mid(objHeader.MessageType, 1, 3) = "COO" Then
                sb.Append(CertificateXML.WriteCertificateXMLReport(objHeader))
            End If
        End If

        sb.Append("</InboundMessage></TradenetDeclaration>")

        ' The database directory is created if missing, so the Data.xml write below never depends
        ' on it already existing.
        If Not System.IO.Directory.Exists(CalnoRixRegReader.getDatabaseDirectory) Then
            System.IO.Directory.CreateDirectory(CalnoRixRegReader.getDatabaseDirectory)
        End If

        ' This overload always writes Data.xml. It shares that file with the named overload called
        ' with "Default", so whichever runs last decides the contents.
        Dim strFilePath As String = CalnoRixRegReader.getDatabaseDirectory & "Data.xml"

        ' Any earlier Data.xml is removed, whichever declaration report overload wrote it.
        If System.IO.File.Exists(strFilePath) = True Then
            System.IO.File.Delete(strFilePath)
        End If

        ' The writer creates a fresh Data.xml in the folder created above if needed.
        Dim sr As New System.IO.StreamWriter(strFilePath)

        sr.Write(sb.ToString())
        sr.Close()
    End Sub

    ''' <summary>
    ''' Declaration report for a cancelled or replaced permit. The three update strings and the
    ''' header's cancellation reason fill the cancellation section, and the result is always written
    ''' to Data.xml.
    ''' </summary>
    Shared Sub WriteNewTradeNetDeclarationReport(ByVal objHeader As TradEPermit.UC.Header _
                                             , ByVal objHeaderRemarks As TradEPermit.UC.HeaderRemarksS _
                                             , ByVal objHeaderCustomsProcedureCodes As TradEPermit.UC.HeaderCustomsProcedureCodes _
                                             , ByVal objCertificate As TradEPermit.UC.Certificate _
                                             , ByVal objCargo As TradEPermit.UC.Cargo _
                                             , ByVal objCargoTransportEquipments As TradEPermit.UC.CargoTransportEquipments _
                                             , ByVal objTransports As TradEPermit.UC.Transports _
                                             , ByVal objParties As TradEPermit.UC.Parties _
                                             , ByVal objLicences As TradEPermit.UC.Licences _
                                             , ByVal objSupportingDocRef As TradEPermit.UC.SupportingDocRefs _
                                             , ByVal objInvoices As TradEPermit.UC.Invoices _
                                             , ByVal objItems As TradEPermit.UC.Items _
                                             , ByVal objSummary As TradEPermit.UC.Summary _
                                             , ByVal objPermit As TradEPermit.UC.Permit _
                                             , ByVal UpdateIndicator As String _
                                             , ByVal UpdatePermit As String _
                                             , ByVal ReplacementPermit As String)

        ' This overload builds the same sections as the other declaration reports up to the
        ' permit. It then writes real cancellation data built from the three update strings.
        Dim sb As New System.Text.StringBuilder

        sb.Append("<?xml version=""1.0"" encoding=""UTF-8""?>" & _
"<TradenetDeclaration xmlns=""urn:crimsonlogic:tn:schema:xsd:TradenetDeclaration"" xmlns:cbc=""urn:crimsonlogic:tn:schema:xsd:CommonBasicComponents-2"" xmlns:cac=""urn:crimsonlogic:tn:schema:xsd:CommonAggregateComponents-2"" xmlns:inp=""urn:crimsonlogic:tn:schema:xsd:InNonPayment"" xmlns:ipt=""urn:crimsonlogic:tn:schema:xsd:InPayment"" xmlns:out=""urn:crimsonlogic:tn:schema:xsd:OutwardDeclaration"" xmlns:tnp=""urn:crimsonlogic:tn:schema:xsd:TranshipmentMovement"" xmlns:coo=""urn:crimsonlogic:tn:schema:xsd:CertificateOfOrigin"" dateTime=""" & System.DateTime.Now.Year & Format(System.DateTime.Now.Month, "00") & Format(System.DateTime.Now.Day, "00") & Format(System.DateTime.Now.Hour, "00") & Format(System.DateTime.Now.Minute, "00") & """ instanceIdentifier=""" & 0 & """>")

        sb.Append("<InboundMessage>")

        ' The header section is written the same way as in the other declaration reports, with
        ' remarks and customs procedure codes.
        sb.Append(HeaderXML.WriteHeaderReport(objHeader, objHeaderRemarks, objHeaderCustomsProcedureCodes))

        sb.Append(CertificateXML.WriteCertificateReport(objCertificate))

        sb.Append(CargoXML.WriteCargoReport(objCargo, objCargoTransportEquipments))

        sb.Append(TransportXML.WriteTransportReport(objTransports))

        ' objHeader is passed to the party writer as elsewhere. In this overload it must also be
        ' non-Nothing because the cancellation reason is read from it further down.
        sb.Append(PartyXML.WritePartyReport(objParties, objHeader))

        sb.Append(LicenceXML.WriteLicenceReport(objLicences))

        sb.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReferenceReport(objSupportingDocRef))

        sb.Append(InvoiceXML.WriteInvoiceReport(objInvoices))

        sb.Append(ItemXML.WriteItemReport(objItems, objCargo))

        sb.Append(SummaryXML.WriteSummaryReport(objSummary))

        ' After the permit this overload goes straight to the cancellation section. It writes no
        ' amendment section and no COO block.
        sb.Append(PermitXML.WritePermitReport(objPermit))

        ' objHeader is read here with no Nothing check, unlike the other report overloads, so this
        ' overload needs a header. Real cancellation data is written where the other overloads
        ' write the null cancellation section, and no certificate-of-origin block is added.
        sb.Append(CancellationXML.WriteCancellationReport(UpdateIndicator, UpdatePermit, ReplacementPermit, objHeader.CancellationReasonCode))

        ' The root and the single InboundMessage are closed right after the cancellation fragment.
        sb.Append("</InboundMessage></TradenetDeclaration>")

        ' As in the other report writers, the directory is created if it is missing before the
        ' file is opened.
        If Not System.IO.Directory.Exists(CalnoRixRegReader.getDatabaseDirectory) Then
            System.IO.Directory.CreateDirectory(CalnoRixRegReader.getDatabaseDirectory)
        End If

        ' The path is always Data.xml, the same file used by the other two declaration report
        ' overloads, so a cancellation report replaces any plain declaration report there.
        Dim strFilePath As String = CalnoRixRegReader.getDatabaseDirectory & "Data.xml"

        ' The previous Data.xml is removed before the writer opens a new one.
        If System.IO.File.Exists(strFilePath) = True Then
            System.IO.File.Delete(strFilePath)
        End If

        ' A new Data.xml is opened for the cancellation report.
        Dim sr As New System.IO.StreamWriter(strFilePath)

        sr.Write(sb.ToString())
        sr.Close()
    End Sub

    ''' <summary>
    ''' Declaration report with an amendment section after the permit. strFilename "Default" means
    ''' AmendmentData.xml.
    ''' </summary>
    Shared Sub WriteNewTradeNetDeclarationUpdateReport(ByVal objHeader As TradEPermit.UC.Header _
                                                            , ByVal objHeaderRemarks As TradEPermit.UC.HeaderRemarksS _
                                                            , ByVal objHeaderCustomsProcedureCodes As TradEPermit.UC.HeaderCustomsProcedureCodes _
                                                            , ByVal objCertificate As TradEPermit.UC.Certificate _
                                                            , ByVal objCargo As TradEPermit.UC.Cargo _
                                                            , ByVal objCargoTransportEquipments As TradEPermit.UC.CargoTransportEquipments _
                                                            , ByVal objTransports As TradEPermit.UC.Transports _
                                                            , ByVal objParties As TradEPermit.UC.Parties _
                                                            , ByVal objLicences As TradEPermit.UC.Licences _
                                                            , ByVal objSupportingDocRef As TradEPermit.UC.SupportingDocRefs _
                                                            , ByVal objInvoices As TradEPermit.UC.Invoices _
                                                            , ByVal objItems As TradEPermit.UC.Items _
                                                            , ByVal objSummary As TradEPermit.UC.Summary _
                                                            , ByVal objPermit As TradEPermit.UC.Permit _
                                                            , ByVal objAmendment As TradEPermit.UC.Amendment _
                                                            , ByVal strFilename As String)

        ' This builds the plain declaration report sections, then an amendment section from
        ' objAmendment, then the null cancellation section. The COO block is not written here.
        Dim sb As New System.Text.StringBuilder

        sb.Append("<?xml version=""1.0"" encoding=""UTF-8""?>" & _
"<TradenetDeclaration xmlns=""urn:crimsonlogic:tn:schema:xsd:TradenetDeclaration"" xmlns:cbc=""urn:crimsonlogic:tn:schema:xsd:CommonBasicComponents-2"" xmlns:cac=""urn:crimsonlogic:tn:schema:xsd:CommonAggregateComponents-2"" xmlns:inp=""urn:crimsonlogic:tn:schema:xsd:InNonPayment"" xmlns:ipt=""urn:crimsonlogic:tn:schema:xsd:InPayment"" xmlns:out=""urn:crimsonlogic:tn:schema:xsd:OutwardDeclaration"" xmlns:tnp=""urn:crimsonlogic:tn:schema:xsd:TranshipmentMovement"" xmlns:coo=""urn:crimsonlogic:tn:schema:xsd:CertificateOfOrigin"" dateTime=""" & System.DateTime.Now.Year & Format(System.DateTime.Now.Month, "00") & Format(System.DateTime.Now.Day, "00") & Format(System.DateTime.Now.Hour, "00") & Format(System.DateTime.Now.Minute, "00") & """ instanceIdentifier=""" & 0 & """>")

        sb.Append("<InboundMessage>")
        ' The header goes first with its remarks and customs procedure codes, as in every
        ' declaration report.
        sb.Append(HeaderXML.WriteHeaderReport(objHeader, objHeaderRemarks, objHeaderCustomsProcedureCodes))

        sb.Append(CertificateXML.WriteCertificateReport(objCertificate))

        sb.Append(CargoXML.WriteCargoReport(objCargo, objCargoTransportEquipments))

        sb.Append(TransportXML.WriteTransportReport(objTransports))

        sb.Append(PartyXML.WritePartyReport(objParties, objHeader))

        sb.Append(LicenceXML.WriteLicenceReport(objLicences))

        sb.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReferenceReport(objSupportingDocRef))

        sb.Append(InvoiceXML.WriteInvoiceReport(objInvoices))

        sb.Append(ItemXML.WriteItemReport(objItems, objCargo))

        sb.Append(SummaryXML.WriteSummaryReport(objSummary))

        ' The permit section is written before the amendment, so the amendment follows the full
        ' permit data.
        sb.Append(PermitXML.WritePermitReport(objPermit))

        ' The amendment fragment comes from AmendmentXML.WriteReportXML and sits between the
        ' permit and the cancellation section.
        sb.Append(AmendmentXML.WriteReportXML(objAmendment))

        ' Amendment reports also end with the null cancellation section, not real cancellation
        ' data.
        sb.Append(CancellationXML.WriteCancellationNullReport1())

        sb.Append("</InboundMessage></TradenetDeclaration>")

        ' "Default" maps to AmendmentData.xml, not Data.xml, so under their default names
        ' amendment reports and plain declaration reports do not overwrite each other.
        If strFilename = "Default" Then strFilename = "AmendmentData.xml"

        If Not System.IO.Directory.Exists(CalnoRixRegReader.getDatabaseDirectory) Then
            System.IO.Directory.CreateDirectory(CalnoRixRegReader.getDatabaseDirectory)
        End If

        ' The path is joined the same way as the other report paths: directory first, then the
        ' file name, with no separator added.
        Dim strFilePath As String = CalnoRixRegReader.getDatabaseDirectory & strFilename

        ' An existing file at that path is removed before the new amendment report is written.
        If System.IO.File.Exists(strFilePath) = True Then
            System.IO.File.Delete(strFilePath)
        End If

        ' The writer opens the new amendment report file at the path built above.
        Dim sr As New System.IO.StreamWriter(strFilePath)

        sr.Write(sb.ToString())
        sr.Close()
    End Sub

    ''' <summary>
    ''' Same content as the overload above, but always written to AmendmentData.xml.
    ''' </summary>
    Shared Sub WriteNewTradeNetDeclarationUpdateReport(ByVal objHeader As TradEPermit.UC.Header _
                                                            , ByVal objHeaderRemarks As TradEPermit.UC.HeaderRemarksS _
                                                            , ByVal objHeaderCustomsProcedureCodes As TradEPermit.UC.HeaderCustomsProcedureCodes _
                                                            , ByVal objCertificate As TradEPermit.UC.Certificate _
                                                            , ByVal objCargo As TradEPermit.UC.Cargo _
                                                            , ByVal objCargoTransportEquipments As TradEPermit.UC.CargoTransportEquipments _
                                                            , ByVal objTransports As TradEPermit.UC.Transports _
                                                            , ByVal objParties As TradEPermit.UC.Parties _
                                                            , ByVal objLicences As TradEPermit.UC.Licences _
                                                            , ByVal objSupportingDocRef As TradEPermit.UC.SupportingDocRefs _
                                                            , ByVal objInvoices As TradEPermit.UC.Invoices _
                                                            , ByVal objItems As TradEPermit.UC.Items _
                                                            , ByVal objSummary As TradEPermit.UC.Summary _
                                                            , ByVal objPermit As TradEPermit.UC.Permit _
                                                            , ByVal objAmendment As TradEPermit.UC.Amendment)

        ' Same sections in the same order as the named update overload, with a fixed file name.
        Dim sb As New System.Text.StringBuilder

        sb.Append("<?xml version=""1.0"" encoding=""UTF-8""?>" & _
"<TradenetDeclaration xmlns=""urn:crimsonlogic:tn:schema:xsd:TradenetDeclaration"" xmlns:cbc=""urn:crimsonlogic:tn:schema:xsd:CommonBasicComponents-2"" xmlns:cac=""urn:crimsonlogic:tn:schema:xsd:CommonAggregateComponents-2"" xmlns:inp=""urn:crimsonlogic:tn:schema:xsd:InNonPayment"" xmlns:ipt=""urn:crimsonlogic:tn:schema:xsd:InPayment"" xmlns:out=""urn:crimsonlogic:tn:schema:xsd:OutwardDeclaration"" xmlns:tnp=""urn:crimsonlogic:tn:schema:xsd:TranshipmentMovement"" xmlns:coo=""urn:crimsonlogic:tn:schema:xsd:CertificateOfOrigin"" dateTime=""" & System.DateTime.Now.Year & Format(System.DateTime.Now.Month, "00") & Format(System.DateTime.Now.Day, "00") & Format(System.DateTime.Now.Hour, "00") & Format(System.DateTime.Now.Minute, "00") & """ instanceIdentifier=""" & 0 & """>")

        sb.Append("<InboundMessage>")

        sb.Append(HeaderXML.WriteHeaderReport(objHeader, objHeaderRemarks, objHeaderCustomsProcedureCodes))

        sb.Append(CertificateXML.WriteCertificateReport(objCertificate))

        sb.Append(CargoXML.WriteCargoReport(objCargo, objCargoTransportEquipments))

        sb.Append(TransportXML.WriteTransportReport(objTransports))

        sb.Append(PartyXML.WritePartyReport(objParties, objHeader))

        sb.Append(LicenceXML.WriteLicenceReport(objLicences))

        sb.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReferenceReport(objSupportingDocRef))

        sb.Append(InvoiceXML.WriteInvoiceReport(objInvoices))

        sb.Append(ItemXML.WriteItemReport(objItems, objCargo))

        sb.Append(SummaryXML.WriteSummaryReport(objSummary))

        sb.Append(PermitXML.WritePermitReport(objPermit))

        ' The amendment fragment comes after the permit, matching the named overload.
        sb.Append(AmendmentXML.WriteReportXML(objAmendment))

        sb.Append(CancellationXML.WriteCancellationNullReport1())

        sb.Append("</InboundMessage></TradenetDeclaration>")

        If Not System.IO.Directory.Exists(CalnoRixRegReader.getDatabaseDirectory) Then
            System.IO.Directory.CreateDirectory(CalnoRixRegReader.getDatabaseDirectory)
        End If

        ' The fixed name is the one the named overload uses for "Default", so both overloads write
        ' to the same file.
        Dim strFilePath As String = CalnoRixRegReader.getDatabaseDirectory & "AmendmentData.xml"

        If System.IO.File.Exists(strFilePath) = True Then
            System.IO.File.Delete(strFilePath)
        End If

        Dim sr As New System.IO.StreamWriter(strFilePath)

        sr.Write(sb.ToString())
        sr.Close()
    End Sub

    ''' <summary>
    ''' Refund report with header, refund, parties, summary and permit only. strFilename "Default"
    ''' means RefundData.xml.
    ''' </summary>
    Shared Sub WriteNewTradeNetRefundReport(ByVal objHeader As TradEPermit.UC.Header _
                                            , ByVal objUpdate As TradEPermit.UC.Update _
                                            , ByVal objParties As TradEPermit.UC.Parties _
                                            , ByVal objSummary As TradEPermit.UC.Summary _
                                            , ByVal objPermit As TradEPermit.UC.Permit _
                                            , ByVal strFilename As String)

        ' The refund report covers five sections: header, refund, parties, summary and permit. It
        ' has no cancellation section and no COO block.
        Dim sb As New System.Text.StringBuilder

        sb.Append("<?xml version=""1.0"" encoding=""UTF-8""?>" & _
"<TradenetDeclaration xmlns=""urn:crimsonlogic:tn:schema:xsd:TradenetDeclaration"" xmlns:cbc=""urn:crimsonlogic:tn:schema:xsd:CommonBasicComponents-2"" xmlns:cac=""urn:crimsonlogic:tn:schema:xsd:CommonAggregateComponents-2"" xmlns:inp=""urn:crimsonlogic:tn:schema:xsd:InNonPayment"" xmlns:ipt=""urn:crimsonlogic:tn:schema:xsd:InPayment"" xmlns:out=""urn:crimsonlogic:tn:schema:xsd:OutwardDeclaration"" xmlns:tnp=""urn:crimsonlogic:tn:schema:xsd:TranshipmentMovement"" xmlns:coo=""urn:crimsonlogic:tn:schema:xsd:CertificateOfOrigin"" dateTime=""" & System.DateTime.Now.Year & Format(System.DateTime.Now.Month, "00") & Format(System.DateTime.Now.Day, "00") & Format(System.DateTime.Now.Hour, "00") & Format(System.DateTime.Now.Minute, "00") & """ instanceIdentifier=""" & 0 & """>")

        ' The root element, namespaces and timestamp format are the same as in the declaration
        ' reports; only the inner wrapper element is different.
        sb.Append("<RefundMessage>")
        ' The refund header is written with a new, empty remarks collection, not with any remarks
        ' from the declaration. Refund reports wrap their content in RefundMessage instead of
        ' InboundMessage.
        sb.Append(HeaderXML.WriteHeaderReport01(objHeader, New TradEPermit.UC.HeaderRemarksS))

        ' The refund section comes from objUpdate through RefundOnlyXML and sits directly after
        ' the header.
        sb.Append(RefundOnlyXML.WriteRefundReport(objUpdate))

        ' As in the declaration reports, the party writer gets the header alongside the party
        ' collection.
        sb.Append(PartyXML.WritePartyReport(objParties, objHeader))

        ' The summary comes after the parties, and the permit closes the data.
        sb.Append(SummaryXML.WriteSummaryReport(objSummary))

        sb.Append(PermitXML.WritePermitReport(objPermit))

        ' RefundMessage and the root are closed together after the permit section.
        sb.Append("</RefundMessage></TradenetDeclaration>")

        ' "Default" maps to RefundData.xml. Any other value, such as "Refund2.xml", is used as the
        ' name unchanged.
        If strFilename = "Default" Then strFilename = "RefundData.xml"

        If Not System.IO.Directory.Exists(CalnoRixRegReader.getDatabaseDirectory) Then
            System.IO.Directory.CreateDirectory(CalnoRixRegReader.getDatabaseDirectory)
        End If

        ' The directory and file name are joined with no separator added, like the other report
        ' paths.
        Dim strFilePath As String = CalnoRixRegReader.getDatabaseDirectory & strFilename

        ' An existing file of the chosen name is removed before the refund report is written.
        If System.IO.File.Exists(strFilePath) = True Then
            System.IO.File.Delete(strFilePath)
        End If

        ' The writer opens the refund report file at the path built above.
        Dim sr As New System.IO.StreamWriter(strFilePath)

        sr.Write(sb.ToString())
        sr.Close()
    End Sub

    ''' <summary>
    ''' Same content as the overload above, but always written to RefundData.xml.
    ''' </summary>
    Shared Sub WriteNewTradeNetRefundReport(ByVal objHeader As TradEPermit.UC.Header _
                                            , ByVal objUpdate As TradEPermit.UC.Update _
                                            , ByVal objParties As TradEPermit.UC.Parties _
                                            , ByVal objSummary As TradEPermit.UC.Summary _
                                            , ByVal objPermit As TradEPermit.UC.Permit)

        ' Same refund sections as the named overload, always written to RefundData.xml.
        Dim sb As New System.Text.StringBuilder

        sb.Append("<?xml version=""1.0"" encoding=""UTF-8""?>" & _
"<TradenetDeclaration xmlns=""urn:crimsonlogic:tn:schema:xsd:TradenetDeclaration"" xmlns:cbc=""urn:crimsonlogic:tn:schema:xsd:CommonBasicComponents-2"" xmlns:cac=""urn:crimsonlogic:tn:schema:xsd:CommonAggregateComponents-2"" xmlns:inp=""urn:crimsonlogic:tn:schema:xsd:InNonPayment"" xmlns:ipt=""urn:crimsonlogic:tn:schema:xsd:InPayment"" xmlns:out=""urn:crimsonlogic:tn:schema:xsd:OutwardDeclaration"" xmlns:tnp=""urn:crimsonlogic:tn:schema:xsd:TranshipmentMovement"" xmlns:coo=""urn:crimsonlogic:tn:schema:xsd:CertificateOfOrigin"" dateTime=""" & System.DateTime.Now.Year & Format(System.DateTime.Now.Month, "00") & Format(System.DateTime.Now.Day, "00") & Format(System.DateTime.Now.Hour, "00") & Format(System.DateTime.Now.Minute, "00") & """ instanceIdentifier=""" & 0 & """>")

        sb.Append("<RefundMessage>")
        ' As in the named overload, the header is written by WriteHeaderReport01 with a fresh
        ' empty remarks collection and no customs procedure codes.
        sb.Append(HeaderXML.WriteHeaderReport01(objHeader, New TradEPermit.UC.HeaderRemarksS))

        sb.Append(RefundOnlyXML.WriteRefundReport(objUpdate))

        sb.Append(PartyXML.WritePartyReport(objParties, objHeader))

        sb.Append(SummaryXML.WriteSummaryReport(objSummary))

        sb.Append(PermitXML.WritePermitReport(objPermit))

        sb.Append("</RefundMessage></TradenetDeclaration>")

        If Not System.IO.Directory.Exists(CalnoRixRegReader.getDatabaseDirectory) Then
            System.IO.Directory.CreateDirectory(CalnoRixRegReader.getDatabaseDirectory)
        End If

        ' The file name here is a local value, not a parameter, so callers cannot redirect this
        ' overload's output.
        Dim strFilename, strFilePath As String
        strFilename = "RefundData.xml"
        ' The path is the database directory followed directly by RefundData.xml, the same file
        ' the named overload writes when given "Default".
        strFilePath = CalnoRixRegReader.getDatabaseDirectory & strFilename

        ' Any earlier refund report at that path is removed first.
        If System.IO.File.Exists(strFilePath) = True Then
            System.IO.File.Delete(strFilePath)
        End If

        Dim sr As New System.IO.StreamWriter(strFilePath)

        sr.Write(sb.ToString())
        sr.Close()
    End Sub

    ''' <summary>
    ''' Error message report. strFilename "Default" means ErrorMessageData.xml.
    ''' </summary>
    Shared Sub WriteErrorMessageReport(ByVal objErrorMessage As TradEPermit.UC.ErrorMessage, ByVal strFilename As String)

        ' The error report is assembled in memory and written in one call, like the other reports.
        Dim sb As New System.Text.StringBuilder

        ' Message reports have no XML declaration and no namespace. The root element is the only
        ' wrapper around what ErrorMessageXML writes.
        sb.Append("<ErrorMessageReportXML>")

        ' Everything inside the root element comes from ErrorMessageXML.WriteReportXML for the
        ' given error message.
        sb.Append(ErrorMessageXML.WriteReportXML(objErrorMessage))

        sb.Append("</ErrorMessageReportXML>")

        ' "Default" maps to ErrorMessageData.xml. Any other value names the file inside the
        ' database directory.
        If strFilename = "Default" Then strFilename = "ErrorMessageData.xml"

        If Not System.IO.Directory.Exists(CalnoRixRegReader.getDatabaseDirectory) Then
            System.IO.Directory.CreateDirectory(CalnoRixRegReader.getDatabaseDirectory)
        End If

        ' The database directory and the chosen name are joined directly, as in every report path
        ' here.
        Dim strFilePath As String = CalnoRixRegReader.getDatabaseDirectory & strFilename

        ' An earlier error report of the same name is removed before the new one is written.
        If System.IO.File.Exists(strFilePath) = True Then
            System.IO.File.Delete(strFilePath)
        End If

        Dim sr As New System.IO.StreamWriter(strFilePath)

        sr.Write(sb.ToString())
        sr.Close()
    End Sub

    ''' <summary>
    ''' Writes the same error report as the overload above, but takes no file name, so it always
    ''' targets ErrorMessageData.xml in the database directory.
    ''' </summary>
    Shared Sub WriteErrorMessageReport(ByVal objErrorMessage As TradEPermit.UC.ErrorMessage)

        Dim sb As New System.Text.StringBuilder

        sb.Append("<ErrorMessageReportXML>")

        ' The content is the same as the named overload produces for the same error message.
        sb.Append(ErrorMessageXML.WriteReportXML(objErrorMessage))

        sb.Append("</ErrorMessageReportXML>")

        If Not System.IO.Directory.Exists(CalnoRixRegReader.getDatabaseDirectory) Then
            System.IO.Directory.CreateDirectory(CalnoRixRegReader.getDatabaseDirectory)
        End If
        Dim strFilename As String
        ' This overload always writes ErrorMessageData.xml. That is the same file the named
        ' overload writes when given "Default".
        strFilename = "ErrorMessageData.xml"
        Dim strFilePath As String = CalnoRixRegReader.getDatabaseDirectory & strFilename

        If System.IO.File.Exists(strFilePath) = True Then
            System.IO.File.Delete(strFilePath)
        End If

        Dim sr As New System.IO.StreamWriter(strFilePath)

        sr.Write(sb.ToString())
        sr.Close()
    End Sub

    ''' <summary>
    ''' Rejection message report. strFilename "Default" means RejectionMessageData.xml.
    ''' </summary>
    Shared Sub WriteRejectionMessageReport(ByVal objRejectionMessage As TradEPermit.UC.RejectionMessage, ByVal strFilename As String)

        ' The rejection report has the same layout as the error report: a bare root element around
        ' one writer's output, with no XML declaration.
        Dim sb As New System.Text.StringBuilder

        sb.Append("<RejectionMessageReportXML>")

        ' RejectionMessageXML.WriteReportXML supplies all the content inside the root.
        sb.Append(RejectionMessageXML.WriteReportXML(objRejectionMessage))

        sb.Append("</RejectionMessageReportXML>")

        ' "Default" maps to RejectionMessageData.xml. Any other value is used as the file name
        ' unchanged.
        If strFilename = "Default" Then strFilename = "RejectionMessageData.xml"

        If Not System.IO.Directory.Exists(CalnoRixRegReader.getDatabaseDirectory) Then
            System.IO.Directory.CreateDirectory(CalnoRixRegReader.getDatabaseDirectory)
        End If

        ' The rejection file path is built by the same directory-then-name join.
        Dim strFilePath As String = CalnoRixRegReader.getDatabaseDirectory & strFilename

        If System.IO.File.Exists(strFilePath) = True Then
            System.IO.File.Delete(strFilePath)
        End If

        Dim sr As New System.IO.StreamWriter(strFilePath)

        sr.Write(sb.ToString())
        sr.Close()
    End Sub

    ''' <summary>
    ''' Writes the rejection report with no file name argument, always into RejectionMessageData.xml
    ''' in the database directory.
    ''' </summary>
    Shared Sub WriteRejectionMessageReport(ByVal objRejectionMessage As TradEPermit.UC.RejectionMessage)

        Dim sb As New System.Text.StringBuilder

        sb.Append("<RejectionMessageReportXML>")

        ' The rejection content comes from the same writer call as in the named overload.
        sb.Append(RejectionMessageXML.WriteReportXML(objRejectionMessage))

        sb.Append("</RejectionMessageReportXML>")

        If Not System.IO.Directory.Exists(CalnoRixRegReader.getDatabaseDirectory) Then
            System.IO.Directory.CreateDirectory(CalnoRixRegReader.getDatabaseDirectory)
        End If
        Dim strFilename As String
        ' This overload always writes RejectionMessageData.xml. That is the same file the named
        ' overload writes when given "Default".
        strFilename = "RejectionMessageData.xml"
        Dim strFilePath As String = CalnoRixRegReader.getDatabaseDirectory & strFilename

        If System.IO.File.Exists(strFilePath) = True Then
            System.IO.File.Delete(strFilePath)
        End If

        Dim sr As New System.IO.StreamWriter(strFilePath)

        sr.Write(sb.ToString())
        sr.Close()
    End Sub

    ''' <summary>
    ''' Approval message report. strFilename "Default" means ApprovalMessageData.xml.
    ''' </summary>
    Shared Sub WriteApprovalMessageReport(ByVal objApprovalMessage As TradEPermit.UC.ApprovalMessage, ByVal strFilename As String)

        ' The approval report follows the same bare-root layout as the error and rejection
        ' reports.
        Dim sb As New System.Text.StringBuilder

        sb.Append("<ApprovalMessageReportXML>")

        ' ApprovalMessageXML.WriteReportXML supplies all the content inside the root.
        sb.Append(ApprovalMessageXML.WriteReportXML(objApprovalMessage))

        sb.Append("</ApprovalMessageReportXML>")

        ' "Default" maps to ApprovalMessageData.xml. Any other value is used as the file name
        ' unchanged.
        If strFilename = "Default" Then strFilename = "ApprovalMessageData.xml"

        If Not System.IO.Directory.Exists(CalnoRixRegReader.getDatabaseDirectory) Then
            System.IO.Directory.CreateDirectory(CalnoRixRegReader.getDatabaseDirectory)
        End If

        ' The approval file path is built by the same directory-then-name join.
        Dim strFilePath As String = CalnoRixRegReader.getDatabaseDirectory & strFilename

        If System.IO.File.Exists(strFilePath) = True Then
            System.IO.File.Delete(strFilePath)
        End If

        Dim sr As New System.IO.StreamWriter(strFilePath)

        sr.Write(sb.ToString())
        sr.Close()
    End Sub

    ''' <summary>
    ''' Writes the approval report with no file name argument, always into ApprovalMessageData.xml
    ''' in the database directory.
    ''' </summary>
    Shared Sub WriteApprovalMessageReport(ByVal objApprovalMessage As TradEPermit.UC.ApprovalMessage)

        Dim sb As New System.Text.StringBuilder

        sb.Append("<ApprovalMessageReportXML>")

        ' The approval content comes from the same writer call as in the named overload.
        sb.Append(ApprovalMessageXML.WriteReportXML(objApprovalMessage))

        sb.Append("</ApprovalMessageReportXML>")

        If Not System.IO.Directory.Exists(CalnoRixRegReader.getDatabaseDirectory) Then
            System.IO.Directory.CreateDirectory(CalnoRixRegReader.getDatabaseDirectory)
        End If
        Dim strFilename As String
        ' This overload always writes ApprovalMessageData.xml. That is the same file the named
        ' overload writes when given "Default".
        strFilename = "ApprovalMessageData.xml"
        Dim strFilePath As String = CalnoRixRegReader.getDatabaseDirectory & strFilename

        If System.IO.File.Exists(strFilePath) = True Then
            System.IO.File.Delete(strFilePath)
        End If

        Dim sr As New System.IO.StreamWriter(strFilePath)

        sr.Write(sb.ToString())
        sr.Close()
    End Sub

    ''' <summary>
    ''' Writes the fee message report. FeeMessageXML output goes inside a FeeMessageReportXML root
    ''' with no XML declaration and no namespace, and the file is saved in the database directory.
    ''' </summary>
    Shared Sub WriteFeeMessageReport(ByVal objFeeMessage As TradEPermit.UC.FeeMessage)

        Dim sb As New System.Text.StringBuilder

        sb.Append("<FeeMessageReportXML>")

        ' All fee content comes from FeeMessageXML.WriteReportXML; this method adds only the root
        ' tags.
        sb.Append(FeeMessageXML.WriteReportXML(objFeeMessage))

        sb.Append("</FeeMessageReportXML>")

        If Not System.IO.Directory.Exists(CalnoRixRegReader.getDatabaseDirectory) Then
            System.IO.Directory.CreateDirectory(CalnoRixRegReader.getDatabaseDirectory)
        End If
        Dim strFilename As String
        ' The fee report has a single overload, so its file name is always FeeMessageData.xml.
        strFilename = "FeeMessageData.xml"
        ' The fee report path is the database directory followed directly by FeeMessageData.xml.
        Dim strFilePath As String = CalnoRixRegReader.getDatabaseDirectory & strFilename

        ' Each call removes the previous fee report, so the folder only ever holds one
        ' FeeMessageData.xml.
        If System.IO.File.Exists(strFilePath) = True Then
            System.IO.File.Delete(strFilePath)
        End If

        Dim sr As New System.IO.StreamWriter(strFilePath)

        sr.Write(sb.ToString())
        sr.Close()
    End Sub

    ''' <summary>
    ''' Writes a message status file. strFilename "Default" means MessageStatus.xml.
    ''' </summary>
    Shared Sub WriteMessageStatusReport(ByVal objHeader As TradEPermit.UC.Header _
                                        , ByVal objHeaderRemarks As TradEPermit.UC.HeaderRemarksS _
                                        , ByVal objCertificate As TradEPermit.UC.Certificate _
                                        , ByVal objCargo As TradEPermit.UC.Cargo _
                                        , ByVal objCargoTransportEquipments As TradEPermit.UC.CargoTransportEquipments _
                                        , ByVal objTransports As TradEPermit.UC.Transports _
                                        , ByVal objParties As TradEPermit.UC.Parties _
                                        , ByVal objLicences As TradEPermit.UC.Licences _
                                        , ByVal objSupportingDocRef As TradEPermit.UC.SupportingDocRefs _
                                        , ByVal objInvoices As TradEPermit.UC.Invoices _
                                        , ByVal objItems As TradEPermit.UC.Items _
                                        , ByVal objSummary As TradEPermit.UC.Summary _
                                        , ByVal objPermit As TradEPermit.UC.Permit _
                                        , ByVal strFilename As String)

        ' Builds a status file with the same root element, namespaces and timestamp format as the
        ' declaration reports, with instanceIdentifier fixed at 0.
        Dim sb As New System.Text.StringBuilder

        sb.Append("<?xml version=""1.0"" encoding=""UTF-8""?>" & _
"<TradenetDeclaration xmlns=""urn:crimsonlogic:tn:schema:xsd:TradenetDeclaration"" xmlns:cbc=""urn:crimsonlogic:tn:schema:xsd:CommonBasicComponents-2"" xmlns:cac=""urn:crimsonlogic:tn:schema:xsd:CommonAggregateComponents-2"" xmlns:inp=""urn:crimsonlogic:tn:schema:xsd:InNonPayment"" xmlns:ipt=""urn:crimsonlogic:tn:schema:xsd:InPayment"" xmlns:out=""urn:crimsonlogic:tn:schema:xsd:OutwardDeclaration"" xmlns:tnp=""urn:crimsonlogic:tn:schema:xsd:TranshipmentMovement"" xmlns:coo=""urn:crimsonlogic:tn:schema:xsd:CertificateOfOrigin"" dateTime=""" & System.DateTime.Now.Year & Format(System.DateTime.Now.Month, "00") & Format(System.DateTime.Now.Day, "00") & Format(System.DateTime.Now.Hour, "00") & Format(System.DateTime.Now.Minute, "00") & """ instanceIdentifier=""" & 0 & """>")

        ' The file holds only the root element and an empty InboundMessage; no declaration data is
        ' written into it.
        sb.Append("<InboundMessage>")

        ' The wrapper is closed immediately, so the file holds one empty InboundMessage inside the
        ' root.
        sb.Append("</InboundMessage></TradenetDeclaration>")

        ' The directory is created here before the "Default" substitution; the two steps do not
        ' depend on each other, so their order has no effect.
        If Not System.IO.Directory.Exists(CalnoRixRegReader.getDatabaseDirectory) Then
            System.IO.Directory.CreateDirectory(CalnoRixRegReader.getDatabaseDirectory)
        End If

        ' "Default" maps to MessageStatus.xml. Any other value names the file inside the database
        ' directory.
        If strFilename = "Default" Then strFilename = "MessageStatus.xml"

        ' The status file path is joined the same way as the other report paths, with no separator
        ' added.
        Dim strFilePath As String = CalnoRixRegReader.getDatabaseDirectory & strFilename

        ' Any earlier status file of the same name is removed before the new one is written.
        If System.IO.File.Exists(strFilePath) = True Then
            System.IO.File.Delete(strFilePath)
        End If

        Dim sr As New System.IO.StreamWriter(strFilePath)

        sr.Write(sb.ToString())
        sr.Close()
    End Sub

    ''' <summary>
    ''' Certificate-of-origin report with header, certificate, transport, parties, items and permit,
    ''' then the certificate block for COO types. It writes no cargo, licence, document, invoice,
    ''' summary or cancellation sections, and always writes CertificateOfOriginData.xml.
    ''' </summary>
    Shared Sub WriteCertificateOfOriginReport(ByVal objHeader As TradEPermit.UC.Header _
                                                , ByVal objHeaderRemarks As TradEPermit.UC.HeaderRemarksS _
                                                , ByVal objHeaderCustomsProcedureCodes As TradEPermit.UC.HeaderCustomsProcedureCodes _
                                                , ByVal objCertificate As TradEPermit.UC.Certificate _
                                                , ByVal objCargo As TradEPermit.UC.Cargo _
                                                , ByVal objCargoTransportEquipments As TradEPermit.UC.CargoTransportEquipments _
                                                , ByVal objTransports As TradEPermit.UC.Transports _
                                                , ByVal objParties As TradEPermit.UC.Parties _
                                                , ByVal objLicences As TradEPermit.UC.Licences _
                                                , ByVal objSupportingDocRef As TradEPermit.UC.SupportingDocRefs _
                                                , ByVal objInvoices As TradEPermit.UC.Invoices _
                                                , ByVal objItems As TradEPermit.UC.Items _
                                                , ByVal objSummary As TradEPermit.UC.Summary _
                                                , ByVal objPermit As TradEPermit.UC.Permit)

        ' The certificate-of-origin report is built in memory like the other reports, with the
        ' same root, namespaces and zero instanceIdentifier.
        Dim sb As New System.Text.StringBuilder

        sb.Append("<?xml version=""1.0"" encoding=""UTF-8""?>" & _
"<TradenetDeclaration xmlns=""urn:crimsonlogic:tn:schema:xsd:TradenetDeclaration"" xmlns:cbc=""urn:crimsonlogic:tn:schema:xsd:CommonBasicComponents-2"" xmlns:cac=""urn:crimsonlogic:tn:schema:xsd:CommonAggregateComponents-2"" xmlns:inp=""urn:crimsonlogic:tn:schema:xsd:InNonPayment"" xmlns:ipt=""urn:crimsonlogic:tn:schema:xsd:InPayment"" xmlns:out=""urn:crimsonlogic:tn:schema:xsd:OutwardDeclaration"" xmlns:tnp=""urn:crimsonlogic:tn:schema:xsd:TranshipmentMovement"" xmlns:coo=""urn:crimsonlogic:tn:schema:xsd:CertificateOfOrigin"" dateTime=""" & System.DateTime.Now.Year & Format(System.DateTime.Now.Month, "00") & Format(System.DateTime.Now.Day, "00") & Format(System.DateTime.Now.Hour, "00") & Format(System.DateTime.Now.Minute, "00") & """ instanceIdentifier=""" & 0 & """>")

        sb.Append("<InboundMessage>")

        ' The header section is written with remarks and customs procedure codes, exactly as in
        ' the declaration reports.
        sb.Append(HeaderXML.WriteHeaderReport(objHeader, objHeaderRemarks, objHeaderCustomsProcedureCodes))

        ' The certificate section from objCertificate is always written here, before the
        ' header-based COO block at the end.
        sb.Append(CertificateXML.WriteCertificateReport(objCertificate))

        ' The transport section follows the certificate directly, because this report has no cargo
        ' section between them.
        sb.Append(TransportXML.WriteTransportReport(objTransports))

        ' Parties get the header as their second argument, as in every other report that includes
        ' them.
        sb.Append(PartyXML.WritePartyReport(objParties, objHeader))

        ' objCargo is still passed to ItemXML here, even though this report writes no cargo
        ' section.
        sb.Append(ItemXML.WriteItemReport(objItems, objCargo))

        ' The permit is the last data section; only the COO block can follow it.
        sb.Append(PermitXML.WritePermitReport(objPermit))

        ' The COO test matches the declaration report: a Nothing check on the header, then the
        ' first three characters of MessageType.
        If Not objHeader Is Nothing Then
            If Mid(objHeader.MessageType, 1, 3) = "COO" Then
                sb.Append(CertificateXML.WriteCertificateXMLReport(objHeader))
            End If
        End If

        sb.Append("</InboundMessage></TradenetDeclaration>")

        If Not System.IO.Directory.Exists(CalnoRixRegReader.getDatabaseDirectory) Then
            System.IO.Directory.CreateDirectory(CalnoRixRegReader.getDatabaseDirectory)
        End If

        ' The file name is fixed and there is no file name parameter, so each call replaces the
        ' previous certificate-of-origin report in the database directory.
        Dim strFilePath As String = CalnoRixRegReader.getDatabaseDirectory & "CertificateOfOriginData.xml"

        ' An earlier CertificateOfOriginData.xml is removed before the new one is written.
        If System.IO.File.Exists(strFilePath) = True Then
            System.IO.File.Delete(strFilePath)
        End If

        ' The writer opens the new report file in the folder checked and created above.
        Dim sr As New System.IO.StreamWriter(strFilePath)

        sr.Write(sb.ToString())
        ' Close flushes the single-line document, completing the certificate-of-origin report.
        sr.Close()
    End Sub

End Class
