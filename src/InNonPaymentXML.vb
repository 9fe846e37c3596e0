' Builds the XML text for an inbound non-payment declaration inside an inp:InNonPayment element,
' appending the header, cargo, transport, party, licence, supporting document, invoice, item and
' summary fragments from shared writer classes in that order. WriteInNonPaymentReport produces the
' same sections through the report writers, with no namespace prefix, no length tests and no
' release location derivation.
Imports System.Text

Public Class InNonPaymentXML
    Public Shared Function WriteInNonPayment(ByVal objInNonPayment As TradEPermit.UC.InNonPayment) As String
        Dim sbXML As New StringBuilder
        Dim strNamespace As String = "inp"
        sbXML.Append("<" & strNamespace & ":InNonPayment>")
        sbXML.Append(HeaderXML.WriteHeader(objInNonPayment.Header, objInNonPayment.HeaderRemarks, objInNonPayment.HeaderCustomsProcedureCodes, strNamespace))
        ' Reading Header.DeclarationType throws when Header is Nothing, so a header is required.
        sbXML.Append(CargoXML.WriteCargo(objInNonPayment.Cargo, objInNonPayment.CargoTransportEquipments, strNamespace, objInNonPayment.Header.DeclarationType))
        ' Unlike OrElse, Or evaluates both writer calls even when the first already has content.
        ' As a result, each transport writer runs twice when the block is written.
        If Len(TransportXML.WriteInTransport(objInNonPayment.Transports, strNamespace)) > 0 Or Len(TransportXML.WriteOutTransport(objInNonPayment.Transports, strNamespace)) > 0 Then
            sbXML.Append(TransportXML.WriteTransportHeader(strNamespace))
            sbXML.Append(TransportXML.WriteInTransport(objInNonPayment.Transports, strNamespace))
            sbXML.Append(TransportXML.WriteOutTransport(objInNonPayment.Transports, strNamespace))
            sbXML.Append(TransportXML.WriteTransportFooter(strNamespace))
        End If
        ' The party text is built twice and appended only when it is longer than 23 characters.
        If Len(PartyXML.WriteParty(objInNonPayment.Parties, objInNonPayment.Header, strNamespace)) > 23 Then sbXML.Append(PartyXML.WriteParty(objInNonPayment.Parties, objInNonPayment.Header, strNamespace))
        sbXML.Append(LicenceXML.WriteLicence(objInNonPayment.Licences, strNamespace))
        sbXML.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReference(objInNonPayment.SupportingDocRefs))
        sbXML.Append(InvoiceXML.WriteInvoice(objInNonPayment.Invoices, strNamespace))
        Dim strReleaseLocationCode As String = String.Empty
        Dim strReleaseLocationCategory As String = String.Empty
        ' The derivation matches the update path. The category comes from receipt over release
        ' when both trim to TFC, and the code comes from release over receipt when both start with
        ' FP. For example, ReleaseLocationCategory TFC with a blank ReceiptLocationCategory gives
        ' TFC.
        If Not objInNonPayment.Cargo Is Nothing Then
            If Trim(objInNonPayment.Cargo.ReleaseLocationCategory) = "TFC" Then
                strReleaseLocationCategory = objInNonPayment.Cargo.ReleaseLocationCategory
            End If
            If Trim(objInNonPayment.Cargo.ReceiptLocationCategory) = "TFC" Then
                strReleaseLocationCategory = objInNonPayment.Cargo.ReceiptLocationCategory
            End If
            If Trim(objInNonPayment.Cargo.ReceiptLocationCode).StartsWith("FP") Then
                strReleaseLocationCode = objInNonPayment.Cargo.ReceiptLocationCode
            End If
            If Trim(objInNonPayment.Cargo.ReleaseLocationCode).StartsWith("FP") Then
                strReleaseLocationCode = objInNonPayment.Cargo.ReleaseLocationCode
            End If
        End If
        sbXML.Append(ItemXML.WriteItem(objInNonPayment.Items, strNamespace, strReleaseLocationCode, strReleaseLocationCategory))
        ' The fourth summary argument is always an empty string here, so the derived category
        ' reaches only the items.
        sbXML.Append(SummaryXML.WriteSummary(objInNonPayment.Summary, strNamespace, strReleaseLocationCode, ""))

        sbXML.Append("</" & strNamespace & ":InNonPayment>")
        Return sbXML.ToString
    End Function

    Public Shared Function WriteInNonPaymentReport(ByVal objInNonPayment As TradEPermit.UC.InNonPayment) As String
        Dim sbXML As New StringBuilder
        Dim strNamespace As String = "inp"
        sbXML.Append("<" & strNamespace & ":InNonPayment>")
        sbXML.Append(HeaderXML.WriteHeaderReport(objInNonPayment.Header, objInNonPayment.HeaderRemarks, objInNonPayment.HeaderCustomsProcedureCodes))
        sbXML.Append(CargoXML.WriteCargoReport(objInNonPayment.Cargo, objInNonPayment.CargoTransportEquipments))
        sbXML.Append(TransportXML.WriteTransportReport(objInNonPayment.Transports))
        sbXML.Append(PartyXML.WritePartyReport(objInNonPayment.Parties, objInNonPayment.Header))
        sbXML.Append(LicenceXML.WriteLicenceReport(objInNonPayment.Licences))
        sbXML.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReferenceReport(objInNonPayment.SupportingDocRefs))
        sbXML.Append(InvoiceXML.WriteInvoiceReport(objInNonPayment.Invoices))
        ' The item report writer is passed Nothing as its second argument.
        sbXML.Append(ItemXML.WriteItemReport(objInNonPayment.Items, Nothing))
        sbXML.Append(SummaryXML.WriteSummaryReport(objInNonPayment.Summary))
        sbXML.Append("</" & strNamespace & ":InNonPayment>")
        Return sbXML.ToString
    End Function

End Class
