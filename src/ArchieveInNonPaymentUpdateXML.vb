' Assembles the archive XML for an in-non-payment update. The update writer's output comes first,
' followed by the declaration body wrapped in a literal inp:Declaration element. Inside the
' wrapper, the section writers run in a fixed order on the nested InNonPayment object. Each writer
' that takes a prefix is given "inp", and their strings are joined without separators.
Imports TradEPermit.UC
Imports System.Text

Public Class ArchieveInNonPaymentUpdateXML
    Public Shared Function WriteArchieveInNonPaymentUpdate(ByVal objInNonPaymentUpdate As InNonPaymentUpdate) As String
        Dim sb As New StringBuilder
        Dim PrefixUsedStr As String = "inp"

        sb.Append(UpdateXML.WriteUpdate(objInNonPaymentUpdate.InNonPaymentUpdate))

        ' The hard-coded "inp:" in both wrapper tags must match PrefixUsedStr. Otherwise the
        ' wrapper and the sections inside it would carry different prefixes.
        sb.Append("<inp:Declaration>")
        sb.Append(HeaderXML.WriteHeader(objInNonPaymentUpdate.InNonPayment.Header, objInNonPaymentUpdate.InNonPayment.HeaderRemarks, objInNonPaymentUpdate.InNonPayment.HeaderCustomsProcedureCodes, PrefixUsedStr))
        sb.Append(CargoXML.WriteCargo(objInNonPaymentUpdate.InNonPayment.Cargo, objInNonPaymentUpdate.InNonPayment.CargoTransportEquipments, PrefixUsedStr, ""))
        ' The transport entries are written between their header and footer calls, with the In
        ' writer before the Out writer, matching the certificate-of-origin layout.
        sb.Append(TransportXML.WriteTransportHeader(PrefixUsedStr))
        sb.Append(TransportXML.WriteArchiveInTransport(objInNonPaymentUpdate.InNonPayment.Transports, PrefixUsedStr))
        sb.Append(TransportXML.WriteArchiveOutTransport(objInNonPaymentUpdate.InNonPayment.Transports, PrefixUsedStr))
        sb.Append(TransportXML.WriteTransportFooter(PrefixUsedStr))
        sb.Append(PartyXML.WriteParty(objInNonPaymentUpdate.InNonPayment.Parties, objInNonPaymentUpdate.InNonPayment.Header, PrefixUsedStr))
        sb.Append(LicenceXML.WriteLicence(objInNonPaymentUpdate.InNonPayment.Licences, PrefixUsedStr))
        sb.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReference(objInNonPaymentUpdate.InNonPayment.SupportingDocRefs))
        sb.Append(InvoiceXML.WriteInvoice(objInNonPaymentUpdate.InNonPayment.Invoices, PrefixUsedStr))
        sb.Append(ItemXML.WriteItem(objInNonPaymentUpdate.InNonPayment.Items, PrefixUsedStr, "", ""))
        sb.Append(SummaryXML.WriteSummary(objInNonPaymentUpdate.InNonPayment.Summary, PrefixUsedStr, "", ""))
        sb.Append("</inp:Declaration>")

        Return sb.ToString
    End Function
End Class
