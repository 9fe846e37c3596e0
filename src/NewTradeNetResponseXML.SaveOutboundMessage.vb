' Reads the received response file from a communication directory and splits it into separate
' TradenetResponse fragments. Each fragment is parsed for its job number, CR number, recipient,
' reference and permit number. Each child of its OutboundMessage elements is then passed to a
' type-specific save routine. Permit and update-permit messages are saved only when their job, CR
' and permit combination appears in the table returned by CheckAndFilterOutboundMessage; the other
' message kinds are saved without that check. Every save result is gathered into one
' TradeNetMessages collection, which the method returns.
Imports System.IO
Imports System.Collections.Generic
Imports System.Data
Imports System.Windows.Forms
Imports CALNORIX.Utilities
Imports CALNORIX.Utilities.ConverterExtensions
Imports System.Xml
Imports TradEPermit.UC
Imports System.Runtime.CompilerServices
Imports CALNORIX.Utilities.StringExtensions
Imports TradEConnectDC
Imports TradEConnectDC.ConverterExtensions

Partial Public Class NewTradeNetResponseXML
    ''' <summary>
    ''' Runs the whole receive pass in one call: read the file, split it, filter it, then dispatch
    ''' each message. The returned collection holds one entry per save call that was reached, so it
    ''' is empty when the file is missing or has no responses.
    ''' </summary>
    Public Shared Function saveOutboundMessage( _
    ByVal strUserID As String, ByVal strCommunicationDirectory As String, _
    Optional ByVal strCompanyRegNumber As String = "", Optional ByRef objRecvMessages As TradeNetMessages = Nothing) As TradeNetMessages
        Dim streamReader As StreamReader = Nothing
        ' Accumulator for every save routine's result; it is the value returned at the end.
        Dim objTradeNetMessages As New TradeNetMessages("", "", False)
        Dim objInPaymentPermit As New InPaymentUpdatePermit
        Dim objParty As Party = Nothing
        Dim strCustomsRegistrationNumber As String = ""
        Dim strJobNumber As String = ""
        Dim strLockID As Object = New Object
        Dim strActualUserID As String
        Dim strMsg As String
        Dim nodeListSub As XmlNodeList
        Dim nodeListUniqueReferenceNumber As XmlNodeList
        Dim strXMLContent As String
        Dim strClassName As String
        Dim arrTNResponseMsg As New List(Of String)
        Dim nodeListOutboundMessage As XmlNodeList
        Dim nodeListPermit As XmlNodeList
        Dim nodeSub As XmlNode
        Dim aryMsg As DataRow()
        Dim dtMsgTypes As DataTable
        Dim strRecipientID As String = ""
        Dim strApplicantReferenceNumber As String = ""
        Dim strPermitNumber As String = ""
        Try
            ' The file name is appended by plain concatenation, so strCommunicationDirectory must
            ' already end with a path separator.
            streamReader = New StreamReader(strCommunicationDirectory & "recv.xml")
            strXMLContent = streamReader.ReadToEnd
            streamReader.Close()
        Catch ex As Exception
            ' On any read failure the startup path is shown and the content becomes empty. The
            ' split loop then finds nothing and the method returns an empty collection instead of
            ' throwing.
            MsgBox(Application.StartupPath)
            strXMLContent = ""
        End Try
        ' Each pass cuts out the first complete response and drops everything up to its closing
        ' tag, so the loop ends once no opening tag remains. Every opening tag must be followed by
        ' its closing tag for the index arithmetic to hold.
        While strXMLContent.IndexOf("<TradenetResponse") > -1
            ' 19 is the length of "</TradenetResponse>", so the fragment runs from the opening tag
            ' through the end of the closing tag. Example: opening at index 10 and closing at 100
            ' give a length of 100 + 19 - 10 = 109, ending at index 118.
            arrTNResponseMsg.Add(strXMLContent.Substring(strXMLContent.IndexOf("<TradenetResponse"), strXMLContent.IndexOf("</TradenetResponse>") + 19 - strXMLContent.IndexOf("<TradenetResponse")))
            strXMLContent = strXMLContent.Substring(strXMLContent.IndexOf("</TradenetResponse>") + 19)
        End While
        'Receive tradenet messages
        'Extract message here and save into database
        'Check data if exists
        dtMsgTypes = New DataTable
        ' The four columns are the keys that the Select filters below match on; the table is
        ' handed empty to the filter routine, which returns the table that is actually used.
        dtMsgTypes.Columns.Add("Job_Number", GetType(String))
        dtMsgTypes.Columns.Add("CR_Number", GetType(String))
        dtMsgTypes.Columns.Add("Permit_Number", GetType(String))
        dtMsgTypes.Columns.Add("Message_Type", GetType(String))
        dtMsgTypes = CreateXML.NewTradeNetResponseXML.CheckAndFilterOutboundMessage(dtMsgTypes, arrTNResponseMsg)
        ' Commits whatever rows the filter routine added, so later Select calls see them as
        ' unchanged rows.
        dtMsgTypes.AcceptChanges()
        'Compare the message with the database
        'Process message
        Dim xmlR1 As XmlDocument
        Dim xmlFileNode As XmlNode
        ' Reuses strXMLContent as the loop variable; after the split loop it holds only trailing
        ' text, so nothing is lost.
        For Each strXMLContent In arrTNResponseMsg
            xmlR1 = New XmlDocument
            xmlR1.LoadXml(strXMLContent)
            ' The job, CR, recipient and reference values are declared outside this loop and
            ' are never cleared; the permit number is cleared for each response. A response
            ' that lacks one of these elements keeps
            ' the value from the previous response.
            nodeListUniqueReferenceNumber = xmlR1.GetElementsByTagName("cac:UniqueReferenceNumber")
            If nodeListUniqueReferenceNumber.Count > 0 Then
                ' Only the first UniqueReferenceNumber element is read, and only its direct
                ' children.
                For Each childSubNode As XmlNode In nodeListUniqueReferenceNumber.Item(0).ChildNodes
                    strClassName = childSubNode.Name
                    Select Case strClassName
                        Case "cbc:ID"
                            strCustomsRegistrationNumber = childSubNode.InnerText.Trim ''Internal Customs CR Number
                        Case "cbc:Date"
                            'line number includes the date
                            strJobNumber = childSubNode.InnerText.Trim
                        Case "cbc:SequenceNumeric"
                            'added 0916
                            strJobNumber = strJobNumber + Format(CInt(childSubNode.InnerText.Trim), "0000")
                    End Select
                Next
            End If
            nodeListUniqueReferenceNumber = xmlR1.GetElementsByTagName("TradenetResponse")
            ' Each fragment begins with "<TradenetResponse", so Item(0) is that root; only its
            ' direct children are scanned for the recipient.
            For Each childSubNode As XmlNode In nodeListUniqueReferenceNumber.Item(0).ChildNodes
                strClassName = childSubNode.Name
                Select Case strClassName
                    Case "cbc:RecipientID"
                        strRecipientID = childSubNode.InnerText.Trim
                End Select
            Next
            'added 1004
            xmlFileNode = xmlR1.GetElementsByTagName("cbc:CommonAccessReference")(0)
            If Not xmlFileNode Is Nothing Then
                strApplicantReferenceNumber = xmlFileNode.InnerText.Trim
            End If
            'added 20120926
            nodeListUniqueReferenceNumber = xmlR1.GetElementsByTagName("cac:Permit")
            ' Cleared per response so the filter below never matches on an earlier response's
            ' permit number.
            strPermitNumber = ""
            If nodeListUniqueReferenceNumber.Count > 0 Then
                For Each childSubNode As XmlNode In nodeListUniqueReferenceNumber.Item(0).ChildNodes
                    strClassName = childSubNode.Name
                    Select Case strClassName
                        Case "cbc:PermitNumber"
                            strPermitNumber = childSubNode.InnerText.Trim
                    End Select
                    ' Stops at the first child once a permit number is known.
                    If Not String.IsNullOrEmpty(strPermitNumber) Then
                        Exit For
                    End If
                Next
            End If
            ' Falls back to the caller's user ID when no actual user is found for this job and CR
            ' number.
            strActualUserID = GetActualUserID(strJobNumber, strCustomsRegistrationNumber)
            If String.IsNullOrEmpty(strActualUserID) Then
                strActualUserID = strUserID
            End If
            nodeListOutboundMessage = xmlR1.GetElementsByTagName("OutboundMessage")
            ' Every OutboundMessage in the fragment is processed. Each direct child names the
            ' message kind and carries its payload as that child's own child nodes.
            For Each nodeMsg As XmlNode In nodeListOutboundMessage
                nodeListPermit = nodeMsg.ChildNodes
                For Each nodeSub In nodeListPermit
                    nodeListSub = nodeSub.ChildNodes
                    strClassName = nodeSub.Name
                    Select Case strClassName
                        ' Whitespace text between elements is ignored.
                        Case "#text"
                        Case "ipt:InPaymentPermit"
                            ' Only permits whose job, CR and permit number combination the filter
                            ' routine kept are saved. With no match, Exit For leaves the loop over
                            ' this OutboundMessage's children, so any later siblings in it are
                            ' skipped as well.
                            aryMsg = dtMsgTypes.Select("Job_Number='" & strJobNumber & "' and CR_Number='" & strCustomsRegistrationNumber & "' and Permit_Number='" & strPermitNumber & "'")
                            If aryMsg.Length = 0 Then
                                Exit For
                            End If
                            'Save & Reply
                            Dim objPayPermit As New InPaymentPermit(strJobNumber, strCustomsRegistrationNumber, strActualUserID)
                            ' The permit object is built with the same keys that are passed
                            ' separately to the save routine.
                            objTradeNetMessages.Add(saveInPaymentPermit(objPayPermit, strActualUserID, strJobNumber, strCustomsRegistrationNumber, strRecipientID, nodeListSub))
                        Case "inp:InNonPaymentPermit"
                            aryMsg = dtMsgTypes.Select("Job_Number='" & strJobNumber & "' and CR_Number='" & strCustomsRegistrationNumber & "' and Permit_Number='" & strPermitNumber & "'")
                            If aryMsg.Length = 0 Then
                                Exit For
                            End If
                            Dim objIPermit As New InNonPaymentPermit(strJobNumber, strCustomsRegistrationNumber, strActualUserID)
                            objTradeNetMessages.Add(saveInNonPaymentPermit(objIPermit, strActualUserID, strJobNumber, strCustomsRegistrationNumber, strRecipientID, nodeListSub))
                        Case "out:OutwardPermit"
                            aryMsg = dtMsgTypes.Select("Job_Number='" & strJobNumber & "' and CR_Number='" & strCustomsRegistrationNumber & "' and Permit_Number='" & strPermitNumber & "'")
                            If aryMsg.Length = 0 Then
                                Exit For
                            End If
                            Dim objOPermit As New OutwardPermit(strJobNumber, strCustomsRegistrationNumber, strActualUserID)
                            objTradeNetMessages.Add(saveOutwardPermit(objOPermit, strActualUserID, strJobNumber, strCustomsRegistrationNumber, strRecipientID, nodeListSub))
                        Case "tnp:TranshipmentMovementPermit"
                            aryMsg = dtMsgTypes.Select("Job_Number='" & strJobNumber & "' and CR_Number='" & strCustomsRegistrationNumber & "' and Permit_Number='" & strPermitNumber & "'")
                            If aryMsg.Length = 0 Then
                                Exit For
                            End If
                            Dim objTPermit As New TranshipmentMovementPermit(strJobNumber, strCustomsRegistrationNumber, strActualUserID)
                            objTradeNetMessages.Add(saveTranshipmentMovementPermit(objTPermit, strActualUserID, strJobNumber, strCustomsRegistrationNumber, strRecipientID, nodeListSub))
                        ' Certificate of origin approvals skip the filter table and are saved for
                        ' every occurrence.
                        Case "coo:CertificateOfOriginApproval"
                            Dim objCofO As New CertificateOfOriginApproval(strJobNumber, strCustomsRegistrationNumber, strActualUserID, "")
                            objTradeNetMessages.Add(saveCertificateOfOriginApproval(objCofO, strActualUserID, strJobNumber, strCustomsRegistrationNumber, strRecipientID, nodeListSub))
                        Case "ipt:InPaymentUpdatePermit"
                            ''Begin of 20121004 - Update IP
                            aryMsg = dtMsgTypes.Select("Job_Number='" & strJobNumber & "' and CR_Number='" & strCustomsRegistrationNumber & "' and Permit_Number='" & strPermitNumber & "'")
                            If aryMsg.Length = 0 Then
                                Exit For
                            End If
                            ' Reuses the object created at declaration, replacing it with one
                            ' keyed on this response.
                            objInPaymentPermit = New InPaymentUpdatePermit(strJobNumber, strCustomsRegistrationNumber, strActualUserID)
                            objTradeNetMessages.Add(saveInPaymentUpdatePermit(objInPaymentPermit, strActualUserID, strJobNumber, strCustomsRegistrationNumber, strRecipientID, nodeListSub))
                        Case "inp:InNonPaymentUpdatePermit"
                            ''Begin of 20121004 - Update IP
                            aryMsg = dtMsgTypes.Select("Job_Number='" & strJobNumber & "' and CR_Number='" & strCustomsRegistrationNumber & "' and Permit_Number='" & strPermitNumber & "'")
                            If aryMsg.Length = 0 Then
                                Exit For
                            End If
                            Dim objUIPermit As New InNonPaymentUpdatePermit(strJobNumber, strCustomsRegistrationNumber, strActualUserID)
                            objTradeNetMessages.Add(saveInNonPaymentUpdatePermit(objUIPermit, strActualUserID, strJobNumber, strCustomsRegistrationNumber, strRecipientID, nodeListSub))
                        Case "out:OutwardUpdatePermit"
                            aryMsg = dtMsgTypes.Select("Job_Number='" & strJobNumber & "' and CR_Number='" & strCustomsRegistrationNumber & "' and Permit_Number='" & strPermitNumber & "'")
                            If aryMsg.Length = 0 Then
                                Exit For
                            End If
                            Dim objOUPermit As New OutwardUpdatePermit(strJobNumber, strCustomsRegistrationNumber, strActualUserID)
                            objTradeNetMessages.Add(saveOutwardUpdatePermit(objOUPermit, strActualUserID, strJobNumber, strCustomsRegistrationNumber, strRecipientID, nodeListSub))
                        Case "tnp:TranshipmentMovementUpdatePermit"
                            aryMsg = dtMsgTypes.Select("Job_Number='" & strJobNumber & "' and CR_Number='" & strCustomsRegistrationNumber & "' and Permit_Number='" & strPermitNumber & "'")
                            If aryMsg.Length = 0 Then
                                Exit For
                            End If
                            Dim objTUPermit As New TranshipmentMovementUpdatePermit(strJobNumber, strCustomsRegistrationNumber, strActualUserID)
                            objTradeNetMessages.Add(saveTranshipmentMovementUpdatePermit(objTUPermit, strActualUserID, strJobNumber, strCustomsRegistrationNumber, strRecipientID, nodeListSub))
                        ' Approval, rejection, error and fee messages are not filtered. Their save
                        ' routines take the job and CR number before the user ID, unlike the
                        ' permit saves.
                        Case "app:ApprovalMessage"
                            Dim objApp As New ApprovalMessage(strJobNumber, strCustomsRegistrationNumber, strActualUserID)
                            objTradeNetMessages.Add(saveApprovalMessage(objApp, strJobNumber, strCustomsRegistrationNumber, strActualUserID, strRecipientID, nodeListSub))
                        Case "rej:RejectionMessage"
                            Dim objRej As New RejectionMessage(strJobNumber, strCustomsRegistrationNumber, strActualUserID)
                            objTradeNetMessages.Add(saveRejectionMessage(objRej, strJobNumber, strCustomsRegistrationNumber, strActualUserID, strRecipientID, nodeListSub))
                        Case "err:ErrorMessage"
                            Dim objErr As New ErrorMessage(strJobNumber, strCustomsRegistrationNumber, strActualUserID)
                            objTradeNetMessages.Add(saveErrorMessage(objErr, strJobNumber, strCustomsRegistrationNumber, strActualUserID, strRecipientID, nodeListSub))
                        Case "fee:FeeMessage"
                            Dim objFee As New FeeMessage(strJobNumber, strCustomsRegistrationNumber, strActualUserID)
                            objTradeNetMessages.Add(saveFeeMessage(objFee, strJobNumber, strCustomsRegistrationNumber, strActualUserID, strRecipientID, nodeListSub))
                        Case "cux:CustomsExchangeRate"
                            ' The exchange rate save takes no message object, only the keys and
                            ' the payload nodes.
                            objTradeNetMessages.Add(saveCustomsExchangeRate(strJobNumber, strCustomsRegistrationNumber, strActualUserID, strRecipientID, nodeListSub))
                        Case "com:CustomsCommonCode"
                            ' Common codes are keyed on the caller-supplied company registration
                            ' number rather than the CR number parsed from the response.
                            objTradeNetMessages.Add(saveCustomsCommonCodes(strJobNumber, strCompanyRegNumber, strActualUserID, strRecipientID, nodeListSub))
                        ' Unrecognised message kinds are skipped without adding anything to the
                        ' result.
                        Case Else
                            Exit Select
                    End Select
                Next
            Next
        Next
        ' Results appear in file order: by response, then by OutboundMessage, then by child.
        Return objTradeNetMessages
    End Function


End Class
