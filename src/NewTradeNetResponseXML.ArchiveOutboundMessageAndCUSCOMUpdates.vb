' Reads an archive file holding one or more TradeNet responses, splits it into separate
' TradenetResponse documents, and turns each element inside their OutboundMessage sections into
' saved records through type-specific save routines. The save results are collected into one
' TradeNetMessages collection for the caller. Each document first provides a job reference, made
' from the date and sequence of its unique reference number, and a recipient ID, and these are
' passed to every save routine for that document. Fee messages are parsed and stored here: first
' the FeeMessage itself, then its matching TradeNetMessage record with dates and status, then an
' audit trail entry. A separate routine runs a fixed series of code-table updates over the current
' day.
Imports System.IO
Imports System.Xml
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports TradEConnectDC
Imports CreateXML.NewTradeNetResponseXML
Imports TradEPermit.UC
Imports CalnoRix.Utilities.Validation
Imports CalnoRix.Utilities.CalnoRixConstant
Imports TradEConnectShared.SharedFunctions
Imports TradEPermit.UC.CustomsExchangeRate
Imports TradEPermit.UC.ErrorMessage
Imports TradEPermit.UC.FeeMessage
Imports TradEPermit.UC.FeeMessageDetail
Imports TradEPermit.UC.Licence

Partial Public Class NewTradeNetResponseXML

    ''' <summary>
    ''' Walks the direct children of a FeeMessage element once, copying header, permit, licence and
    ''' fee details onto objFeeMessage. A repeated single-valued element overwrites the earlier
    ''' value, while licences accumulate. Each date element is cut into fixed-width digit fields by
    ''' Substring. Text that is too short or not numeric throws, and nothing here catches it.
    ''' </summary>
    Private Shared Function saveArchiveFeeMessage(ByRef objFeeMessage As FeeMessage _
    , ByVal strJobNumber As String _
    , ByVal strCRNumber As String _
    , ByVal strUserID As String _
    , ByVal strRecipientID As String _
    , ByVal xmlBase2 As XmlNodeList) As TradeNetMessage

        Dim Cnt As Integer = 0

        ' General Info
        objFeeMessage.TradeNetMessage.JobNumber = strJobNumber
        objFeeMessage.TradeNetMessage.CRNumber = strCRNumber
        objFeeMessage.TradeNetMessage.UserID = strUserID
        ' The same "FEEMSG" type string is set on the separately built TradeNetMessage below, so
        ' both objects carry the same job number, CR number, user and type.
        objFeeMessage.TradeNetMessage.MessageType = "FEEMSG"

        ' The recipient ID is only a default; a cbc:DeclarantID element later in the message
        ' replaces it.
        objFeeMessage.Header.DeclarantID = strRecipientID
        objFeeMessage.Header.JobNumber = strJobNumber
        objFeeMessage.Header.CRNumber = strCRNumber
        objFeeMessage.Header.UserID = strUserID

        ' Both dates start at the DateTime default value. UCRDate keeps that value when no
        ' cbc:DateSubmitted is present, which the check after Update detects. dateReceived is
        ' stored unchanged if cbc:DateReceived is absent.
        Dim dateReceived As New DateTime
        Dim UCRDate As New DateTime

        For Each xNode As XmlNode In xmlBase2

            Dim xmlN As XmlNodeList
            xmlN = xNode.ChildNodes

            Select Case xNode.Name
                ' Whitespace text nodes between elements are matched here so they fall through
                ' without effect.
                Case "#text"

                Case "cbc:MessageReference"
                    objFeeMessage.Header.MessageReference = xNode.InnerText.Trim()

                Case "cac:UniqueReferenceNumber"
                    For Each x As XmlNode In xmlN
                        Select Case x.Name
                            Case "#text"

                            Case "cbc:ID"
                                objFeeMessage.Header.UCRID = x.InnerText.Trim()
                            Case "cbc:Date"
                                objFeeMessage.Header.UCRDate = x.InnerText.Trim()
                            Case "cbc:SequenceNumeric"
                                objFeeMessage.Header.UCRSequence = x.InnerText.Trim()
                        End Select
                    Next
                Case "cbc:IssuingAuthorityID"
                    objFeeMessage.Header.IssuingAuthorityID = xNode.InnerText.Trim()
                Case "cbc:DeclarantID"
                    objFeeMessage.Header.DeclarantID = xNode.InnerText.Trim()
                Case "cbc:CommonAccessReference"
                    ' The cbc:CommonAccessReference value goes to the header's MessageType. This
                    ' is separate from the fixed "FEEMSG" type on the TradeNetMessage.
                    objFeeMessage.Header.MessageType = xNode.InnerText.Trim()
                Case "cbc:IssueDateTime"
                    ' The text is read as year (4), month, day, hour and minute (2 each), so at
                    ' least 12 digits are needed; seconds are always set to 0.
                    objFeeMessage.Permit.CAApprovalDateTime = New DateTime(Convert.ToInt32(xNode.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xNode.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xNode.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xNode.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xNode.InnerText.Trim.Substring(10, 2)), 0)
                Case "cbc:PermitNumber"
                    objFeeMessage.Permit.PermitNumber = xNode.InnerText.Trim()


                Case "cac:Licence"
                    ' Only cbc:ReferenceID children count. Each one appends a new Licence stamped
                    ' with the job, CR and user, so two ReferenceIDs give two licences.
                    For Each x As XmlNode In xmlN
                        Select Case x.Name
                            Case "cbc:ReferenceID"
                                objFeeMessage.Licence.Add(New Licence)
                                objFeeMessage.Licence(objFeeMessage.Licence.Count - 1).JobNumber = strJobNumber
                                objFeeMessage.Licence(objFeeMessage.Licence.Count - 1).CRNumber = strCRNumber
                                objFeeMessage.Licence(objFeeMessage.Licence.Count - 1).UserID = strUserID

                                objFeeMessage.Licence(objFeeMessage.Licence.Count - 1).IDNumber = x.InnerText.Trim()
                        End Select
                    Next

                Case "cbc:DateReceived"
                    ' Unlike IssueDateTime, this needs 14 digits: year, month, day, hour, minute
                    ' and second, with Local kind.
                    dateReceived = New DateTime(Convert.ToInt32(xNode.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xNode.InnerText.Trim.Substring(4, 2)), _
                                                                Convert.ToInt32(xNode.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xNode.InnerText.Trim.Substring(8, 2)), _
                                                                Convert.ToInt32(xNode.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xNode.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                Case "cbc:DateSubmitted"

                    ' The submitted time is kept in a local variable rather than on the
                    ' FeeMessage; it becomes the TradeNetMessage's DateSubmitted after the fee
                    ' message is saved.
                    UCRDate = New DateTime(Convert.ToInt32(xNode.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xNode.InnerText.Trim.Substring(4, 2)), _
                                                                Convert.ToInt32(xNode.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xNode.InnerText.Trim.Substring(8, 2)), _
                                                                Convert.ToInt32(xNode.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xNode.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)

                Case "cac:FeeDetail"
                    For Each x As XmlNode In xmlN
                        Dim xmlN2 As XmlNodeList
                        xmlN2 = x.ChildNodes
                        Select Case x.Name
                            Case "#text"

                            Case "cbc:FeeAmount"
                                objFeeMessage.FeeMessageDetail.FeeAmount = Convert.ToDouble(x.InnerText.Trim())
                                ' The currency code is taken only when the element's first
                                ' attribute is named currencyID; any other attribute order leaves
                                ' FeeCurrencyCode unchanged.
                                If x.Attributes(0).Name = "currencyID" Then
                                    objFeeMessage.FeeMessageDetail.FeeCurrencyCode = x.Attributes(0).Value
                                End If
                            Case "cbc:FeeDate"
                                objFeeMessage.FeeMessageDetail.FeeDate = New DateTime(Convert.ToInt32(x.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(x.InnerText.Trim.Substring(4, 2)), _
                                                                Convert.ToInt32(x.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(x.InnerText.Trim.Substring(8, 2)), _
                                                                Convert.ToInt32(x.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(x.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                            Case "cac:FeeRemarks"
                                ' Free-text lines fill FeeRemarks1, then FeeRemarks2; a third or
                                ' later line is dropped. Len treats Nothing as length 0, so an
                                ' unset remark counts as empty.
                                For Each z As XmlNode In xmlN2
                                    If z.Name = "cbc:FreeText" Then
                                        If Len(objFeeMessage.FeeMessageDetail.FeeRemarks1) = 0 Then
                                            objFeeMessage.FeeMessageDetail.FeeRemarks1 = z.InnerText.Trim()
                                        ElseIf Len(objFeeMessage.FeeMessageDetail.FeeRemarks2) = 0 Then
                                            objFeeMessage.FeeMessageDetail.FeeRemarks2 = z.InnerText.Trim()
                                        End If
                                    End If
                                Next
                        End Select
                    Next


            End Select
        Next
        Cnt = 0

        ' The fee message is saved before the TradeNetMessage record is built, so it is already
        ' stored even if a later step throws.
        objFeeMessage.Update()

        ' Save TradenetMessage
        Dim objTradeNetMessage As New TradeNetMessage(strJobNumber, strCRNumber, strUserID, True)
        objTradeNetMessage.MessageType = "FEEMSG"
        ' LoadRecord runs before any field is assigned, so the values set below are written over
        ' whatever it loaded.
        objTradeNetMessage.LoadRecord()

        Dim dtDateSubmitted As DateTime = objTradeNetMessage.DateSubmitted
        ' Comparing with Nothing tests for the DateTime default, meaning no cbc:DateSubmitted was
        ' seen; MinDate() is stored in that case.
        If UCRDate = Nothing Then
            objTradeNetMessage.DateSubmitted = MinDate()
        Else
            objTradeNetMessage.DateSubmitted = UCRDate
        End If
        objTradeNetMessage.PermitPrintIndicator = objTradeNetMessage.PermitPrintIndicator
        objTradeNetMessage.DateReceived = dateReceived
        ' Every archived fee message is stored with status "R" and the receive date parsed above.
        objTradeNetMessage.MessageStatus = "R"
        objTradeNetMessage.Update()

        Dim objReports As New CalnoRix.Reports.Reports
        ' The audit entry records the job number and the message type, which is "FEEMSG" here.
        objReports.Write_Audit_Trail(strCRNumber, strUserID, "Archive/Restore - Permit", "Save Document References : " & strJobNumber & "/" & objTradeNetMessage.MessageType.ToString)
        objReports = Nothing

        Return objTradeNetMessage
    End Function

    ''' <summary>
    ''' Returns the records produced for every recognised outbound element in the file at
    ''' strFolPath, across all the TradenetResponse documents it contains. A file with no documents
    ''' yields an empty collection.
    ''' </summary>
    Public Shared Function saveArchiveOutboundMessage(ByVal strCRNumber As String, ByVal strUserID As String, ByVal strFolPath As String) As TradeNetMessages
        ' The reader is opened outside the Try, so a missing or unreadable path throws to the
        ' caller instead of reaching the message box below.
        Dim SR As New StreamReader(strFolPath)
        Dim result As String
        ' One collection gathers the results of every document in the file.
        Dim objTradeNetMessages As New TradeNetMessages("", "", False)
        Dim InPayPermit As New InPaymentUpdatePermit
        Dim objFromParty As Party = Nothing

        Dim xmlSender As XmlNodeList
        Dim xmlRecipient As XmlNodeList

        Dim strDate As String = ""

        Dim objTemp As New Object

        Dim oInPayPermit As InPaymentPermit
        Dim oInNonPayPermit As InNonPaymentPermit
        Dim oOutPermit As OutwardPermit
        Dim oTransPermit As TranshipmentMovementPermit _
        , objUpdateInPaymentPermit As InPaymentUpdatePermit _
        , objUpdateInNonPaymentPermit As InNonPaymentUpdatePermit _
        , objUpdateOutwardPermit As OutwardUpdatePermit _
        , objUpdateTranshipPermit As TranshipmentMovementUpdatePermit
        Dim objApprovalMessage As ApprovalMessage
        Dim objCertificateOfOriginApproval As CertificateOfOriginApproval
        Dim objRejectionMessage As RejectionMessage
        Dim objErrorMessage As ErrorMessage
        Dim objFeeMessage As FeeMessage

        Dim docArr As New List(Of String)

        Dim strRecipientID As String = ""

        Try
            result = SR.ReadToEnd()
            ' Entity references other than &amp;, &lt; and &gt; are turned into literal characters
            ' on the whole text before splitting. &amp;, &lt; and &gt; are left as they are, so they
            ' still parse as entities.
            result = result.Replace("&quot;", """").Replace("&apos;", "'").Replace("&#37;", "%").Trim

            SR.Close()
        Catch ex As Exception
            ' On a read error the startup path is shown and the text is cleared, so the split loop
            ' finds nothing and an empty collection is returned.
            MsgBox(Application.StartupPath)
            result = ""
        End Try
        ' Each pass cuts from the first "<TradenetResponse" through the end of the next closing
        ' tag, whose length is 19, then keeps only the text after it. For
        ' "a<TradenetResponse>b</TradenetResponse>c" the chunk is the full element and the
        ' remainder is "c", which ends the loop.
        Do Until result.IndexOf("<TradenetResponse") <= -1
            docArr.Add(result.Substring(result.IndexOf("<TradenetResponse"), ((result.IndexOf("</TradenetResponse>") + 19) - result.IndexOf("<TradenetResponse"))))
            result = result.Substring(result.IndexOf("</TradenetResponse>") + 19)
        Loop

        For Each xDocument As String In docArr
            Dim xmlBase3 As XmlDocument
            Dim xmlBase1 As XmlNodeList

            xmlBase3 = New XmlDocument
            ' With no resolver, LoadXml does not fetch external DTDs or entities named in a
            ' document.
            xmlBase3.XmlResolver = Nothing
            xmlBase3.LoadXml(xDocument)

            xmlBase1 = xmlBase3.GetElementsByTagName("cac:UniqueReferenceNumber")

            ' The job reference is the cbc:Date text followed by the sequence padded to four
            ' digits, so a date text D with sequence "7" gives "D0007". strDate is declared
            ' outside the loop, so a document without this element reuses the previous document's
            ' value.
            If xmlBase1.Count > 0 Then
                For Each xNode1 As XmlNode In xmlBase1(0).ChildNodes
                    Select Case xNode1.Name
                        Case "cbc:Date"
                            strDate = xNode1.InnerText.Trim()
                        Case "cbc:SequenceNumeric"
                            strDate = strDate & Format(CInt(xNode1.InnerText.Trim), "0000")
                    End Select
                Next
            End If

            ' Get Recipient ID
            xmlBase1 = xmlBase3.GetElementsByTagName("TradenetResponse")

            ' Only direct children of the first TradenetResponse element are read, and the last
            ' cbc:RecipientID wins. As with strDate, a missing value carries over from the
            ' previous document.
            For Each xNode1 As XmlNode In xmlBase1(0).ChildNodes
                Select Case xNode1.Name
                    Case "cbc:RecipientID"
                        strRecipientID = xNode1.InnerText.Trim()
                End Select
            Next

            ' Every OutboundMessage element in the document is processed, whatever its depth. Each
            ' child's element name selects which object to build and which save routine receives
            ' the child's own nodes. Names not listed are ignored.
            xmlBase1 = xmlBase3.GetElementsByTagName("OutboundMessage")

            For Each xNode1 As XmlNode In xmlBase1
                xmlSender = xNode1.ChildNodes

                For Each xNode2 As XmlNode In xmlSender


                    xmlRecipient = xNode2.ChildNodes
                    Select Case xNode2.Name
                        Case "#text"

                        Case "ipt:InPaymentPermit"
                            oInPayPermit = New InPaymentPermit(strDate, strCRNumber, strUserID)
                            objTradeNetMessages.Add(saveArchiveInPaymentPermit(oInPayPermit, strUserID, strDate, strCRNumber, strRecipientID, xmlRecipient))
                        Case "inp:InNonPaymentPermit"
                            oInNonPayPermit = New InNonPaymentPermit(strDate, strCRNumber, strUserID)
                            objTradeNetMessages.Add(saveArchiveInNonPaymentPermit(oInNonPayPermit, strUserID, strDate, strCRNumber, strRecipientID, xmlRecipient))
                        Case "out:OutwardPermit"
                            oOutPermit = New OutwardPermit(strDate, strCRNumber, strUserID)
                            objTradeNetMessages.Add(saveArchiveOutwardPermit(oOutPermit, strUserID, strDate, strCRNumber, strRecipientID, xmlRecipient))
                        Case "tnp:TranshipmentMovementPermit"
                            oTransPermit = New TranshipmentMovementPermit(strDate, strCRNumber, strUserID)
                            objTradeNetMessages.Add(saveArchiveTranshipmentMovementPermit(oTransPermit, strUserID, strDate, strCRNumber, strRecipientID, xmlRecipient))
                        Case "coo:CertificateOfOriginApproval"
                            objCertificateOfOriginApproval = New CertificateOfOriginApproval(strDate, strCRNumber, strUserID, "")
                            objTradeNetMessages.Add(saveArchiveCertificateOfOriginApproval(objCertificateOfOriginApproval, strUserID, strDate, strCRNumber, strRecipientID, xmlRecipient))
                        Case "ipt:InPaymentUpdatePermit"
                            objUpdateInPaymentPermit = New InPaymentUpdatePermit(strDate, strCRNumber, strUserID)
                            objTradeNetMessages.Add(saveArchiveInPaymentUpdatePermit(objUpdateInPaymentPermit, strUserID, strDate, strCRNumber, strRecipientID, xmlRecipient))
                        Case "inp:InNonPaymentUpdatePermit"
                            objUpdateInNonPaymentPermit = New InNonPaymentUpdatePermit(strDate, strCRNumber, strUserID)
                            objTradeNetMessages.Add(saveArchiveInNonPaymentUpdatePermit(objUpdateInNonPaymentPermit, strUserID, strDate, strCRNumber, strRecipientID, xmlRecipient))
                        Case "out:OutwardUpdatePermit"
                            objUpdateOutwardPermit = New OutwardUpdatePermit(strDate, strCRNumber, strUserID)
                            objTradeNetMessages.Add(saveArchiveOutwardUpdatePermit(objUpdateOutwardPermit, strUserID, strDate, strCRNumber, strRecipientID, xmlRecipient))
                        Case "tnp:TranshipmentUpdatePermit"
                            objUpdateTranshipPermit = New TranshipmentMovementUpdatePermit(strDate, strCRNumber, strUserID)
                            objTradeNetMessages.Add(saveArchiveTranshipmentMovementUpdatePermit(objUpdateTranshipPermit, strUserID, strDate, strCRNumber, strRecipientID, xmlRecipient))
                        Case "ApprovalMessage"
                            objApprovalMessage = New ApprovalMessage(strDate, strCRNumber, strUserID)
                            objTradeNetMessages.Add(saveArchiveApprovalMessage(objApprovalMessage, strDate, strCRNumber, strUserID, strRecipientID, xmlRecipient))
                        Case "RejectionMessage"
                            objRejectionMessage = New RejectionMessage(strDate, strCRNumber, strUserID)
                            objTradeNetMessages.Add(saveArchiveRejectionMessage(objRejectionMessage, strDate, strCRNumber, strUserID, strRecipientID, xmlRecipient))
                        Case "ErrorMessage"
                            objErrorMessage = New ErrorMessage(strDate, strCRNumber, strUserID)
                            objTradeNetMessages.Add(saveArchiveErrorMessage(objErrorMessage, strDate, strCRNumber, strUserID, strRecipientID, xmlRecipient))
                        Case "FeeMessage"
                            objFeeMessage = New FeeMessage(strDate, strCRNumber, strUserID)
                            ' The argument order matches saveArchiveFeeMessage, so strDate becomes
                            ' the fee message's job number and strRecipientID its default
                            ' declarant.
                            objTradeNetMessages.Add(saveArchiveFeeMessage(objFeeMessage, strDate, strCRNumber, strUserID, strRecipientID, xmlRecipient))
                        Case "cux:CustomsExchangeRate"
                            ' Exchange rates get no pre-built object; the save routine receives
                            ' only the keys and the element's child nodes.
                            objTradeNetMessages.Add(saveCustomsExchangeRate(strDate, strCRNumber, strUserID, strRecipientID, xmlRecipient))
                    End Select
                Next

            Next
        Next

        Return objTradeNetMessages
    End Function

    ''' <summary>
    ''' Runs the code-table update routines one after another in this fixed order, each over the
    ''' same window covering the current local day.
    ''' </summary>
    Private Shared Function PerformCUSCOMUpdates() As Boolean
        ' Now is read once, so both bounds fall on the same day even if the call happens just
        ' before midnight. The upper bound stops at 23:59:59, so the final fraction of a second is
        ' outside the window.
        Dim timeUCR As DateTime = Now
        Dim dateFrom As New DateTime(timeUCR.Year, timeUCR.Month, timeUCR.Day, 0, 0, 0)
        Dim dateTo As New DateTime(timeUCR.Year, timeUCR.Month, timeUCR.Day, 23, 59, 59)

        PerformUpdateCASCCode(dateFrom, dateTo)
        PerformUpdateHSCode(dateFrom, dateTo)
        PerformUpdateCountryCode(dateFrom, dateTo)
        PerformUpdateCustomsProcedureCodeLinkHS(dateFrom, dateTo)
        PerformUpdateInternationalPort(dateFrom, dateTo)

        PerformUpdateSingaporePlace(dateFrom, dateTo)
    End Function

End Class
