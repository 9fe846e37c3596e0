' Parses two kinds of inbound trade response XML into stored records: a fee message, and a table
' of customs exchange rates. Each shared function walks a list of element nodes and skips text
' nodes. It then dispatches on the prefixed element name and copies trimmed inner text into
' business objects. Fee data goes into the caller's fee message, which is then updated. Each
' exchange rate is saved as its own record after deleting any record with the same issue date and
' currency code. Both functions then write an audit trail entry and return a TradeNetMessage to
' the caller.
Option Explicit On

Imports System
Imports System.Xml
Imports TradEPermit.UC
Imports CalnoRix.Reports
Imports CalnoRix.Message
Imports TradEPermit.UC.TradeNetMessage
Imports TradEPermit.UC.HSCodePermitLink
Imports TradEPermit.UC.Product
Imports TradEConnectUC
Imports TradEConnectDC
Imports System.Data.SQLite
Imports CalnoRix.Utilities
Imports CalnoRix.Utilities.NameConstant
Imports TradEPermit.UC.TradeNetMessage.Element
Imports TradEConnectUC.TradeNet
Imports TradEConnectUC.MessageStatus
Imports TradEPermit.UC.ApplicationLookup
Imports TradEPermit.UC.StringDataType
Imports TradEPermit.UC.Permit.MessageID
Imports System.Windows.Forms

Partial Public Class NewTradeNetResponseXML

#Region "Save Fee Message"

    ''' <summary>
    ''' Fills the caller's fee message from the response elements and persists it. It then loads the
    ''' stored FEEMSG message for the same job, CR number and user, stamps it as received and
    ''' returns that message, not the fee message. The fee message is passed ByRef, so the caller
    ''' sees all parsed fields.
    ''' </summary>
    Private Shared Function saveFeeMessage(ByRef objFeeMessage As TradEPermit.UC.FeeMessage, _
    ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, _
    ByVal strRecipientID As String, _
    ByVal xmlBase2 As XmlNodeList) As TradEPermit.UC.TradeNetMessage
        Dim iTemp As Integer = 0

        objFeeMessage.TradeNetMessage.JobNumber = strJobNumber
        objFeeMessage.TradeNetMessage.CRNumber = strCRNumber
        objFeeMessage.TradeNetMessage.UserID = strUserID
        objFeeMessage.TradeNetMessage.MessageType = "FEEMSG"

        ' The recipient ID is only a default; a later cbc:DeclarantID element overwrites it.
        objFeeMessage.Header.DeclarantID = strRecipientID
        objFeeMessage.Header.JobNumber = strJobNumber
        objFeeMessage.Header.CRNumber = strCRNumber
        objFeeMessage.Header.UserID = strUserID

        Dim childXmlBase As XmlNodeList
        Dim childXmlBase2 As XmlNodeList
        Dim nodeElement As XmlNode
        Dim nodeElement2 As XmlNode
        Dim nodeElement3 As XmlNode
        Dim nodeElement4 As XmlNode
        Dim sFieldName As String

        For Each nodeElement2 In xmlBase2
            childXmlBase = nodeElement2.ChildNodes

            sFieldName = nodeElement2.Name

            ' Text nodes, such as whitespace between elements, carry no field and are skipped
            ' before dispatch.
            If sFieldName = "#text" Then Continue For

            Select Case sFieldName
                Case "cbc:MessageReference"
                    objFeeMessage.Header.MessageReference = nodeElement2.InnerText.Trim()
                Case "cac:UniqueReferenceNumber"
                    For Each nodeElement3 In childXmlBase
                        sFieldName = nodeElement3.Name
                        If sFieldName = "#text" Then Continue For

                        Select Case sFieldName
                            Case "cbc:ID"
                                objFeeMessage.Header.UCRID = nodeElement3.InnerText.Trim()
                            Case "cbc:Date"
                                objFeeMessage.Header.UCRDate = nodeElement3.InnerText.Trim()
                            Case "cbc:SequenceNumeric"
                                objFeeMessage.Header.UCRSequence = nodeElement3.InnerText.Trim()
                        End Select
                    Next
                Case "cbc:IssuingAuthorityID"
                    objFeeMessage.Header.IssuingAuthorityID = nodeElement2.InnerText.Trim()
                Case "cbc:DeclarantID"
                    objFeeMessage.Header.DeclarantID = nodeElement2.InnerText.Trim()
                Case "cbc:CommonAccessReference"
                    objFeeMessage.Header.MessageType = nodeElement2.InnerText.Trim()
                Case "cbc:IssueDateTime"
                    ' Reads fixed positions from the trimmed text: year 0-3, month 4-5, day 6-7,
                    ' hour 8-9 and minute 10-11; seconds are forced to 0. Text shorter than twelve
                    ' characters makes Substring throw, and nothing in this function catches it.
                    objFeeMessage.Permit.CAApprovalDateTime = New Date( _
                        Convert.ToInt32(nodeElement2.InnerText.Trim().Substring(0, 4)), _
                        Convert.ToInt32(nodeElement2.InnerText.Trim().Substring(4, 2)), _
                        Convert.ToInt32(nodeElement2.InnerText.Trim().Substring(6, 2)), _
                        Convert.ToInt32(nodeElement2.InnerText.Trim().Substring(8, 2)), _
                        Convert.ToInt32(nodeElement2.InnerText.Trim().Substring(10, 2)), _
                        0)
                Case "cbc:PermitNumber"
                    objFeeMessage.Permit.PermitNumber = nodeElement2.InnerText.Trim()
                Case "cac:Licence"
                    '10. Business License Type
                    For Each nodeElement3 In childXmlBase
                        ' Only cbc:ReferenceID children count. Each one appends a new Licence, and
                        ' index Count - 1 addresses the entry just added. Repeated IDs give
                        ' repeated entries.
                        If nodeElement3.Name = "cbc:ReferenceID" Then
                            objFeeMessage.Licence.Add(New Licence)
                            objFeeMessage.Licence(objFeeMessage.Licence.Count - 1).JobNumber = strJobNumber
                            objFeeMessage.Licence(objFeeMessage.Licence.Count - 1).CRNumber = strCRNumber
                            objFeeMessage.Licence(objFeeMessage.Licence.Count - 1).UserID = strUserID
                            objFeeMessage.Licence(objFeeMessage.Licence.Count - 1).IDNumber = nodeElement3.InnerText.Trim()
                        End If
                    Next
                Case "cac:FeeDetail"
                    For Each nodeElement3 In childXmlBase
                        childXmlBase2 = nodeElement3.ChildNodes

                        sFieldName = nodeElement3.Name

                        If sFieldName = "#text" Then Continue For

                        Select Case sFieldName
                            Case "cbc:FeeAmount"
                                objFeeMessage.FeeMessageDetail.FeeAmount = Convert.ToDouble(nodeElement3.InnerText.Trim())
                                ' Only the first attribute is checked. If it is not named
                                ' currencyID, FeeCurrencyCode keeps whatever value it already had.
                                If nodeElement3.Attributes.Item(0).Name = "currencyID" Then
                                    objFeeMessage.FeeMessageDetail.FeeCurrencyCode = nodeElement3.Attributes.Item(0).Value
                                End If
                            Case "cbc:FeeDate"
                                ' Uses only the first eight characters (year, month, day), so the
                                ' fee date is at midnight.
                                objFeeMessage.FeeMessageDetail.FeeDate = New Date( _
                                    Convert.ToInt32(nodeElement3.InnerText.Trim().Substring(0, 4)), _
                                    Convert.ToInt32(nodeElement3.InnerText.Trim().Substring(4, 2)), _
                                    Convert.ToInt32(nodeElement3.InnerText.Trim().Substring(6, 2)))
                            Case "cac:FeeRemarks"
                                For Each nodeElement4 In childXmlBase2
                                    If nodeElement4.Name = "cbc:FreeText" Then
                                        ' Each cbc:FreeText fills the first empty remark slot.
                                        ' Once both slots hold text, any further remarks are
                                        ' dropped. An empty remark leaves its slot free for the
                                        ' next one.
                                        If Len(objFeeMessage.FeeMessageDetail.FeeRemarks1) = 0 Then
                                            objFeeMessage.FeeMessageDetail.FeeRemarks1 = nodeElement4.InnerText.Trim()
                                        ElseIf Len(objFeeMessage.FeeMessageDetail.FeeRemarks2) = 0 Then
                                            objFeeMessage.FeeMessageDetail.FeeRemarks2 = nodeElement4.InnerText.Trim()
                                        End If
                                    End If
                                Next
                        End Select
                    Next
            End Select
        Next

        iTemp = 0

        ' The fee message is stored before the outbound message is loaded and updated below.
        objFeeMessage.Update()

        Dim objOutboundMessage As TradEPermit.UC.TradeNetMessage
        Dim dateSubmitted As Date

        Dim objReports As Reports


        ' Addresses the stored outbound message by the same job number, CR number and user that
        ' were stamped on the fee message above.
        objOutboundMessage = New TradEPermit.UC.TradeNetMessage(strJobNumber, strCRNumber, strUserID, True)

        objOutboundMessage.MessageType = "FEEMSG"

        objOutboundMessage.LoadRecord()

        ' The submitted date is read and assigned back unchanged, so the Update below writes the
        ' value that was loaded.
        dateSubmitted = objOutboundMessage.DateSubmitted


        objOutboundMessage.DateSubmitted = dateSubmitted
        objOutboundMessage.PermitPrintIndicator = True
        objOutboundMessage.DateReceived = Date.Now()
        ' Status R is set together with the receipt time and the print flag, in a single Update.
        objOutboundMessage.MessageStatus = "R"

        objOutboundMessage.Update()

        objReports = New Reports
        ' The audit text names the job number and FEEMSG so the entry can be matched to this
        ' message.
        objReports.Write_Audit_Trail(strCRNumber, strUserID, "Communication - In-Tray", "Receive Document References : " & strJobNumber & "/FEEMSG")
        objReports = Nothing

        Return objOutboundMessage
    End Function

#End Region

#Region "Save Customs Exchange Rate"

    '------------------------------------------------------------------------------
    ' Function: saveCustomsExchangeRate
    '
    '           save customsExchangeRate in Customs and Currency in calnorix
    '-----------------------------------------------------------------------------

    Private Shared Function saveCustomsExchangeRate(ByVal strJobNumber As String, _
                                              ByVal strCRNumber As String, ByVal strUserID As String, _
                                              ByVal strRecipientID As String, _
                                              ByVal xmlBase2 As XmlNodeList) As TradEPermit.UC.TradeNetMessage

        ' All three dates start at CalnoRixConstant.MinDate. A rate element that comes before any
        ' period element in the document is saved with that minimum date.
        Dim dateIssued As New Date
        Dim dateStarate As New Date
        Dim dateEndDate As New Date
        dateIssued = CalnoRixConstant.MinDate
        dateStarate = CalnoRixConstant.MinDate
        dateEndDate = CalnoRixConstant.MinDate

        Dim objReports As Reports
        Dim objCustomsExchangeRate As CurrencyExchangeRate
        Dim objTradeNet As TradEPermit.UC.TradeNetMessage

        Dim CustomRemarks1 As String = ""
        Dim CustomRemarks2 As String = ""
        Dim CustomRemarks3 As String = ""
        Dim CustomRemarks4 As String = ""
        Dim CustomRemarks5 As String = ""

        Dim sFieldName As String
        Dim xmlBase3 As XmlNodeList
        Dim nodeElement As XmlNode
        Dim nodeElement3 As XmlNode
        Dim nodeElement4 As XmlNode
        Dim objCurrencyExchangeRatel As CurrencyExchangeRate
        Dim nodeElement5 As XmlNode

        For Each nodeElement In xmlBase2
            xmlBase3 = nodeElement.ChildNodes
            sFieldName = nodeElement.Name

            If sFieldName = "#text" Then Continue For

            Select Case sFieldName
                Case "cbc:IssueDate"
                    dateIssued = New Date( _
                       Convert.ToInt32(nodeElement.InnerText.Trim().Substring(0, 4)), _
                       Convert.ToInt32(nodeElement.InnerText.Trim().Substring(4, 2)), _
                       Convert.ToInt32(nodeElement.InnerText.Trim().Substring(6, 2)), _
                       0, 0, 1)
                Case "cac:EffectivePeriod"
                    '12. Exchange Rate 
                    For Each nodeElement3 In xmlBase3
                        sFieldName = nodeElement3.Name
                        If sFieldName = "#text" Then Continue For

                        Select Case sFieldName
                            Case "cbc:StartDate"
                                ' The start date gets time 00:00:01 and the end date 23:59:59. The
                                ' effective period therefore runs through the last second of its
                                ' end day.
                                dateStarate = New Date( _
                                  Convert.ToInt32(nodeElement3.InnerText.Trim().Substring(0, 4)), _
                                  Convert.ToInt32(nodeElement3.InnerText.Trim().Substring(4, 2)), _
                                  Convert.ToInt32(nodeElement3.InnerText.Trim().Substring(6, 2)), _
                                  0, 0, 1)
                            Case "cbc:EndDate"
                                dateEndDate = New Date( _
                                  Convert.ToInt32(nodeElement3.InnerText.Trim().Substring(0, 4)), _
                                  Convert.ToInt32(nodeElement3.InnerText.Trim().Substring(4, 2)), _
                                  Convert.ToInt32(nodeElement3.InnerText.Trim().Substring(6, 2)), _
                              23, 59, 59)

                        End Select
                    Next
                Case "cac:CustomsRemarks"
                    For Each nodeElement3 In xmlBase3
                        sFieldName = nodeElement3.Name

                        ' Remarks are kept in function-level variables, so they build up across
                        ' every cac:CustomsRemarks element. Each FreeText fills the first empty
                        ' slot of five; a sixth is dropped.
                        If sFieldName = "cbc:FreeText" Then
                            If Len(CustomRemarks1) = 0 Then
                                CustomRemarks1 = nodeElement3.InnerText.Trim()
                            ElseIf Len(CustomRemarks2) = 0 Then
                                CustomRemarks2 = nodeElement3.InnerText.Trim()
                            ElseIf Len(CustomRemarks3) = 0 Then
                                CustomRemarks3 = nodeElement3.InnerText.Trim()
                            ElseIf Len(CustomRemarks4) = 0 Then
                                CustomRemarks4 = nodeElement3.InnerText.Trim()
                            ElseIf Len(CustomRemarks5) = 0 Then
                                CustomRemarks5 = nodeElement3.InnerText.Trim()
                            End If
                        End If
                    Next
                ' A separate record is built for each cac:ExchangeRate element. It copies the
                ' dates and remarks gathered so far, so period or remark elements that come after
                ' it in document order do not reach it. The start date is used as the issue date.
                Case "cac:ExchangeRate"
                    objCurrencyExchangeRatel = New CurrencyExchangeRate

                    objCurrencyExchangeRatel.IssueDate = dateStarate
                    objCurrencyExchangeRatel.StartDate = dateStarate
                    objCurrencyExchangeRatel.EndDate = dateEndDate

                    objCurrencyExchangeRatel.Remarks1 = CustomRemarks1
                    objCurrencyExchangeRatel.Remarks2 = CustomRemarks2
                    objCurrencyExchangeRatel.Remarks3 = CustomRemarks3
                    objCurrencyExchangeRatel.Remarks4 = CustomRemarks4
                    objCurrencyExchangeRatel.Remarks5 = CustomRemarks5

                    ' Order matters here. cbc:RateUnit divides the rate already read. For example,
                    ' a rate of 75.5 with a unit of 100 is stored as 0.755. If RateUnit comes
                    ' before CurrencyExchangeRate, the later assignment is not divided. Units
                    ' other than 100 or 1000 leave the rate as sent.
                    For Each nodeElement4 In xmlBase3
                        If nodeElement4.Name <> "#text" Then

                            sFieldName = nodeElement4.Name
                            Select Case sFieldName
                                Case "cbc:CurrencyCode"
                                    objCurrencyExchangeRatel.CurrencyCode = nodeElement4.InnerText.Trim()
                                Case "cbc:CurrencyDescription"
                                    objCurrencyExchangeRatel.CurrencyDescription = nodeElement4.InnerText.Trim()
                                Case "cbc:CurrencyExchangeRate"
                                    objCurrencyExchangeRatel.CurrencyExchangeRate = Convert.ToDouble(nodeElement4.InnerText.Trim())
                                Case "cbc:RateUnit"
                                    objCurrencyExchangeRatel.UnitRate = Convert.ToDouble(nodeElement4.InnerText.Trim())

                                    If objCurrencyExchangeRatel.UnitRate = 100 Then
                                        objCurrencyExchangeRatel.CurrencyExchangeRate = objCurrencyExchangeRatel.CurrencyExchangeRate / 100
                                    End If

                                    If objCurrencyExchangeRatel.UnitRate = 1000 Then
                                        objCurrencyExchangeRatel.CurrencyExchangeRate = objCurrencyExchangeRatel.CurrencyExchangeRate / 1000
                                    End If

                                Case "cbc:CountryName"
                                    objCurrencyExchangeRatel.CountryCode = nodeElement4.InnerText.Trim()
                            End Select
                        End If
                    Next
                    ' Deleting by issue date and currency code before saving replaces any earlier
                    ' record. If one response repeats a currency, the last occurrence wins.
                    objCurrencyExchangeRatel.DeleteRecord(objCurrencyExchangeRatel.IssueDate, objCurrencyExchangeRatel.CurrencyCode)
                    objCurrencyExchangeRatel.Save()
            End Select

        Next
        ' Built after the loop, so it takes the final period dates and remarks rather than those
        ' of any single rate element.
        objCustomsExchangeRate = New CurrencyExchangeRate

        objCustomsExchangeRate.IssueDate = dateStarate
        objCustomsExchangeRate.StartDate = dateStarate
        objCustomsExchangeRate.EndDate = dateEndDate

        objCustomsExchangeRate.Remarks1 = CustomRemarks1
        objCustomsExchangeRate.Remarks2 = CustomRemarks2
        objCustomsExchangeRate.Remarks3 = CustomRemarks3
        objCustomsExchangeRate.Remarks4 = CustomRemarks4
        objCustomsExchangeRate.Remarks5 = CustomRemarks5

        ' SDAC always sends Custom Exchange Rates for SGD as 1, 
        ' But BIZLink didn't send these rates so Insert a record for the SGD

        objCustomsExchangeRate.CurrencyCode = "SGD"
        objCustomsExchangeRate.CurrencyDescription = "DOLLAR"
        objCustomsExchangeRate.CurrencyExchangeRate = 1
        objCustomsExchangeRate.UnitRate = 1
        objCustomsExchangeRate.CountryCode = "SG"
        ' The delete comes first so that receiving the message again replaces the SGD row for that
        ' start date instead of adding a second one.
        objCustomsExchangeRate.DeleteRecord(objCustomsExchangeRate.IssueDate, objCustomsExchangeRate.CurrencyCode)
        objCustomsExchangeRate.Save()

        ' This message object is only constructed and typed here; it is neither loaded nor updated
        ' before being returned. The audit entry below uses a fixed text without the job number.
        objTradeNet = New TradEPermit.UC.TradeNetMessage(strJobNumber, strCRNumber, strUserID, "CUSEXR", True)
        objTradeNet.MessageType = "CUSEXR"
        objReports = New Reports
        objReports.Write_Audit_Trail(strCRNumber, strUserID, "Communication - In-Tray", "Receive Document References :CUSEXR")
        objReports = Nothing

        Return objTradeNet
    End Function

#End Region

End Class
