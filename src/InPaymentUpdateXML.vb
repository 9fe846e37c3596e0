' Builds the XML text for an inbound payment declaration update inside an ipt:InPaymentUpdate
' element. The full overload writes the update fragment and then a Declaration element with the
' declaration sections, in the same order as the non-payment update. A refund-only overload
' replaces the declaration with a refund fragment made from the header, party, supporting
' documents, items and summary. A cancellation overload writes only a cancellation fragment after
' the update. Each of these three forms has a Report counterpart that uses the report writers
' without namespace prefixes.
Imports System.Text

Public Class InPaymentUpdateXML
    Public Shared Function WriteInPaymentUpdate(ByVal objInPaymentUpdate As TradEPermit.UC.InPaymentUpdate) As String
        Dim sbXML As New StringBuilder
        Dim strNamespace As String = "ipt"
        sbXML.Append("<" & strNamespace & ":InPaymentUpdate>")
        sbXML.Append(UpdateXML.WriteUpdate(objInPaymentUpdate.InPaymentUpdate))
        sbXML.Append("<" & strNamespace & ":Declaration>")
        sbXML.Append(HeaderXML.WriteHeader(objInPaymentUpdate.InPayment.Header, objInPaymentUpdate.InPayment.HeaderRemarks, objInPaymentUpdate.InPayment.HeaderCustomsProcedureCodes, strNamespace))
        ' Reading Header.DeclarationType throws when Header is Nothing, so the nested declaration
        ' must have a header.
        sbXML.Append(CargoXML.WriteCargo(objInPaymentUpdate.InPayment.Cargo, objInPaymentUpdate.InPayment.CargoTransportEquipments, strNamespace, objInPaymentUpdate.InPayment.Header.DeclarationType))
        ' Only the in-transport output decides whether the transport block is written, and only
        ' that output is appended; this method never writes out-transport content. For example,
        ' empty in-transport with non-empty out-transport produces no transport block at all.
        If Len(TransportXML.WriteInTransport(objInPaymentUpdate.InPayment.Transports, strNamespace)) > 0 Then
            sbXML.Append(TransportXML.WriteTransportHeader(strNamespace))
            sbXML.Append(TransportXML.WriteInTransport(objInPaymentUpdate.InPayment.Transports, strNamespace))
            sbXML.Append(TransportXML.WriteTransportFooter(strNamespace))
        End If
        ' The party fragment is measured and appended as two separate calls and is kept only when
        ' it is longer than 23 characters.
        If Len(PartyXML.WriteParty(objInPaymentUpdate.InPayment.Parties, objInPaymentUpdate.InPayment.Header, strNamespace)) > 23 Then sbXML.Append(PartyXML.WriteParty(objInPaymentUpdate.InPayment.Parties, objInPaymentUpdate.InPayment.Header, strNamespace))
        sbXML.Append(LicenceXML.WriteLicence(objInPaymentUpdate.InPayment.Licences, strNamespace))
        sbXML.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReference(objInPaymentUpdate.InPayment.SupportingDocRefs))
        sbXML.Append(InvoiceXML.WriteInvoice(objInPaymentUpdate.InPayment.Invoices, strNamespace))
        Dim strReleaseLocationCode As String = String.Empty
        Dim strReleaseLocationCategory As String = String.Empty
        ' The category is taken from receipt over release when both trim to TFC, and the code from
        ' release over receipt when both start with FP. With no Cargo, both values stay empty.
        If Not objInPaymentUpdate.InPayment.Cargo Is Nothing Then
            If Trim(objInPaymentUpdate.InPayment.Cargo.ReleaseLocationCategory) = "TFC" Then
                strReleaseLocationCategory = objInPaymentUpdate.InPayment.Cargo.ReleaseLocationCategory
            End If
            If Trim(objInPaymentUpdate.InPayment.Cargo.ReceiptLocationCategory) = "TFC" Then
                strReleaseLocationCategory = objInPaymentUpdate.InPayment.Cargo.ReceiptLocationCategory
            End If
            If Trim(objInPaymentUpdate.InPayment.Cargo.ReceiptLocationCode).StartsWith("FP") Then
                strReleaseLocationCode = objInPaymentUpdate.InPayment.Cargo.ReceiptLocationCode
            End If
            If Trim(objInPaymentUpdate.InPayment.Cargo.ReleaseLocationCode).StartsWith("FP") Then
                strReleaseLocationCode = objInPaymentUpdate.InPayment.Cargo.ReleaseLocationCode
            End If
        End If
        sbXML.Append(ItemXML.WriteItem(objInPaymentUpdate.InPayment.Items, strNamespace, strReleaseLocationCode, strReleaseLocationCategory))
        ' As in the non-payment update, the summary receives only the derived code, not the
        ' category.
        sbXML.Append(SummaryXML.WriteSummary(objInPaymentUpdate.InPayment.Summary, strNamespace, strReleaseLocationCode))

        sbXML.Append("</" & strNamespace & ":Declaration>")
        sbXML.Append("</" & strNamespace & ":InPaymentUpdate>")
        Return sbXML.ToString
    End Function

    ''' <summary>
    ''' Refund-only overload: the update fragment is followed by a refund fragment instead of a
    ''' Declaration element, and the supporting documents, items and summary are passed through
    ''' unchanged.
    ''' </summary>
    Public Shared Function WriteInPaymentUpdate(ByVal objUpdate As TradEPermit.UC.Update, ByVal objHeader As TradEPermit.UC.Header, ByVal objParty As TradEPermit.UC.Party, ByVal objSupportDocRefs As TradEPermit.UC.SupportingDocRefs, ByVal objItems As TradEPermit.UC.Items, ByVal objSummary As TradEPermit.UC.Summary) As String
        Dim sbXML As New StringBuilder
        sbXML.Append("<ipt:InPaymentUpdate>")
        sbXML.Append(UpdateXML.WriteUpdate(objUpdate))
        sbXML.Append(RefundOnlyXML.WriteRefundOnly(objHeader, objParty, objSupportDocRefs, objItems, objSummary))
        sbXML.Append("</ipt:InPaymentUpdate>")
        Return sbXML.ToString
    End Function

    ''' <summary>
    ''' Cancellation overload: only the update fragment and a cancellation fragment built from the
    ''' header and one party are written.
    ''' </summary>
    Public Shared Function WriteInPaymentUpdate(ByVal objUpdate As TradEPermit.UC.Update, ByVal objHeader As TradEPermit.UC.Header, ByVal objParty As TradEPermit.UC.Party) As String
        Dim sbXML As New StringBuilder
        sbXML.Append("<ipt:InPaymentUpdate>")
        sbXML.Append(UpdateXML.WriteUpdate(objUpdate))
        sbXML.Append(CancellationXML.WriteCancellation(objHeader, objParty))
        sbXML.Append("</ipt:InPaymentUpdate>")
        Return sbXML.ToString
    End Function

    ''' <summary>
    ''' Report form of the full update. Transport and party are appended without the length tests,
    ''' and no release location values are passed to the item or summary report writers.
    ''' </summary>
    Public Shared Function WriteInPaymentUpdateReport(ByVal objInPaymentUpdate As TradEPermit.UC.InPaymentUpdate) As String
        Dim sbXML As New StringBuilder
        Dim strNamespace As String = "ipt"
        sbXML.Append("<" & strNamespace & ":InPaymentUpdate>")
        sbXML.Append(UpdateXML.WriteUpdateReport(objInPaymentUpdate.InPaymentUpdate))
        sbXML.Append(HeaderXML.WriteHeaderReport(objInPaymentUpdate.InPayment.Header, objInPaymentUpdate.InPayment.HeaderRemarks, objInPaymentUpdate.InPayment.HeaderCustomsProcedureCodes))
        sbXML.Append(CargoXML.WriteCargoReport(objInPaymentUpdate.InPayment.Cargo, objInPaymentUpdate.InPayment.CargoTransportEquipments))
        sbXML.Append(TransportXML.WriteTransportReport(objInPaymentUpdate.InPayment.Transports))
        sbXML.Append(PartyXML.WritePartyReport(objInPaymentUpdate.InPayment.Parties, objInPaymentUpdate.InPayment.Header))
        sbXML.Append(LicenceXML.WriteLicenceReport(objInPaymentUpdate.InPayment.Licences))
        sbXML.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReferenceReport(objInPaymentUpdate.InPayment.SupportingDocRefs))
        sbXML.Append(InvoiceXML.WriteInvoiceReport(objInPaymentUpdate.InPayment.Invoices))
        sbXML.Append(ItemXML.WriteItemReport(objInPaymentUpdate.InPayment.Items))
        sbXML.Append(SummaryXML.WriteSummaryReport(objInPaymentUpdate.InPayment.Summary))
        sbXML.Append("</" & strNamespace & ":InPaymentUpdate>")
        Return sbXML.ToString
    End Function

    ''' <summary>
    ''' Report form of the refund-only overload, using the report writers for the update and refund
    ''' fragments.
    ''' </summary>
    Public Shared Function WriteInPaymentUpdateReport(ByVal objUpdate As TradEPermit.UC.Update, ByVal objHeader As TradEPermit.UC.Header, ByVal objParty As TradEPermit.UC.Party, ByVal objSupportDocRefs As TradEPermit.UC.SupportingDocRefs, ByVal objItems As TradEPermit.UC.Items, ByVal objSummary As TradEPermit.UC.Summary) As String
        Dim sbXML As New StringBuilder
        sbXML.Append("<ipt:InPaymentUpdate>")
        sbXML.Append(UpdateXML.WriteUpdateReport(objUpdate))
        sbXML.Append(RefundOnlyXML.WriteRefundOnlyReport(objHeader, objParty, objSupportDocRefs, objItems, objSummary))
        sbXML.Append("</ipt:InPaymentUpdate>")
        Return sbXML.ToString
    End Function

    ''' <summary>
    ''' Report form of the cancellation overload.
    ''' </summary>
    Public Shared Function WriteInPaymentUpdateReport(ByVal objUpdate As TradEPermit.UC.Update, ByVal objHeader As TradEPermit.UC.Header, ByVal objParty As TradEPermit.UC.Party) As String
        Dim sbXML As New StringBuilder
        sbXML.Append("<ipt:InPaymentUpdate>")
        sbXML.Append(UpdateXML.WriteUpdateReport(objUpdate))
        sbXML.Append(CancellationXML.WriteCancellationReport(objHeader, objParty))
        sbXML.Append("</ipt:InPaymentUpdate>")
        Return sbXML.ToString
    End Function

End Class
