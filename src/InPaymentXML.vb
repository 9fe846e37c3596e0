' Builds the XML text for an inbound payment declaration inside an ipt:InPayment element,
' appending the header, cargo, transport, party, licence, supporting document, invoice, item and
' summary fragments from shared writer classes in that order. The release location code and
' category taken from the cargo are passed to both the item and summary writers.
Imports System.Text

Public Class InPaymentXML
    ''' <summary>
    ''' The object is passed ByRef, but the method only reads from it and never assigns the
    ''' parameter.
    ''' </summary>
    Public Shared Function WriteInPayment(ByRef objInPayment As TradEPermit.UC.InPayment) As String
        Dim sbXML As New StringBuilder
        Dim strNamespace As String = "ipt"
        sbXML.Append("<" & strNamespace & ":InPayment>")
        sbXML.Append(HeaderXML.WriteHeader(objInPayment.Header, objInPayment.HeaderRemarks, objInPayment.HeaderCustomsProcedureCodes, strNamespace))
        sbXML.Append(CargoXML.WriteCargo(objInPayment.Cargo, objInPayment.CargoTransportEquipments, strNamespace, objInPayment.Header.DeclarationType))
        ' Or evaluates both transport writers, and both are called again when appended, so each
        ' one runs twice whenever the block is written.
        If Len(TransportXML.WriteInTransport(objInPayment.Transports, strNamespace)) > 0 Or Len(TransportXML.WriteOutTransport(objInPayment.Transports, strNamespace)) > 0 Then
            sbXML.Append(TransportXML.WriteTransportHeader(strNamespace))
            sbXML.Append(TransportXML.WriteInTransport(objInPayment.Transports, strNamespace))
            sbXML.Append(TransportXML.WriteOutTransport(objInPayment.Transports, strNamespace))
            sbXML.Append(TransportXML.WriteTransportFooter(strNamespace))
        End If
        If Len(PartyXML.WriteParty(objInPayment.Parties, objInPayment.Header, strNamespace)) > 23 Then sbXML.Append(PartyXML.WriteParty(objInPayment.Parties, objInPayment.Header, strNamespace))
        sbXML.Append(LicenceXML.WriteLicence(objInPayment.Licences, strNamespace))
        sbXML.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReference(objInPayment.SupportingDocRefs))
        sbXML.Append(InvoiceXML.WriteInvoice(objInPayment.Invoices, strNamespace))
        Dim strReleaseLocationCode As String = String.Empty
        Dim strReleaseLocationCategory As String = String.Empty
        ' The category is taken from receipt over release when both trim to TFC, and the code from
        ' release over receipt when both start with FP.
        If Not objInPayment.Cargo Is Nothing Then
            If Trim(objInPayment.Cargo.ReleaseLocationCategory) = "TFC" Then
                strReleaseLocationCategory = objInPayment.Cargo.ReleaseLocationCategory
            End If
            If Trim(objInPayment.Cargo.ReceiptLocationCategory) = "TFC" Then
                strReleaseLocationCategory = objInPayment.Cargo.ReceiptLocationCategory
            End If
            If Trim(objInPayment.Cargo.ReceiptLocationCode).StartsWith("FP") Then
                strReleaseLocationCode = objInPayment.Cargo.ReceiptLocationCode
            End If
            If Trim(objInPayment.Cargo.ReleaseLocationCode).StartsWith("FP") Then
                strReleaseLocationCode = objInPayment.Cargo.ReleaseLocationCode
            End If
        End If
        sbXML.Append(ItemXML.WriteItem(objInPayment.Items, strNamespace, strReleaseLocationCode, strReleaseLocationCategory))
        ' Unlike the non-payment paths, the summary here receives both the derived code and the
        ' derived category.
        sbXML.Append(SummaryXML.WriteSummary(objInPayment.Summary, strNamespace, strReleaseLocationCode, strReleaseLocationCategory))

        sbXML.Append("</" & strNamespace & ":InPayment>")
        Return sbXML.ToString
    End Function

End Class
