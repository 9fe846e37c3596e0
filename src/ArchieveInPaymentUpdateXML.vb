Option Explicit On
Option Strict Off
Imports TradEPermit.UC

Public Class ArchieveInPaymentUpdateXML

    Public Shared Function WriteArchieveInPaymentUpdate(ByVal objInPaymentUpdate As InPaymentUpdate) As String

        Dim strXML As New System.Text.StringBuilder
        Dim strPrefix As String

        strPrefix = "ipt"
        ' Written before the Declaration element opens, so the update data sits ahead of it as a
        ' sibling rather than inside it.
        strXML.Append(UpdateXML.WriteUpdate(objInPaymentUpdate.InPaymentUpdate))
        strXML.Append("<ipt:Declaration>")
        strXML.Append(HeaderXML.WriteHeader(objInPaymentUpdate.InPayment.Header, objInPaymentUpdate.InPayment.HeaderRemarks, objInPaymentUpdate.InPayment.HeaderCustomsProcedureCodes, strPrefix))
        strXML.Append(CargoXML.WriteCargo(objInPaymentUpdate.InPayment.Cargo, objInPaymentUpdate.InPayment.CargoTransportEquipments, strPrefix, ""))
        strXML.Append(TransportXML.WriteTransportHeader(strPrefix))
        strXML.Append(TransportXML.WriteArchiveInTransport(objInPaymentUpdate.InPayment.Transports, strPrefix))
        strXML.Append(TransportXML.WriteTransportFooter(strPrefix))
        strXML.Append(PartyXML.WriteParty(objInPaymentUpdate.InPayment.Parties, objInPaymentUpdate.InPayment.Header, strPrefix))
        strXML.Append(LicenceXML.WriteLicence(objInPaymentUpdate.InPayment.Licences, strPrefix))
        strXML.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReference(objInPaymentUpdate.InPayment.SupportingDocRefs))
        strXML.Append(InvoiceXML.WriteInvoice(objInPaymentUpdate.InPayment.Invoices, strPrefix))
        strXML.Append(ItemXML.WriteItem(objInPaymentUpdate.InPayment.Items, strPrefix, "", ""))
        strXML.Append(SummaryXML.WriteSummary(objInPaymentUpdate.InPayment.Summary, strPrefix, "", ""))
        ' Must stay last because it closes the element opened before the header, so any new
        ' section has to be appended above this line.
        strXML.Append("</ipt:Declaration>")
        Return strXML.ToString()

    End Function

End Class
