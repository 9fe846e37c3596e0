' Serialises an InNonPayment declaration by calling shared section writers in a fixed order and
' joining their output into one string. The Append order is the element order of the result, and
' the method adds no enclosing element of its own.
Option Explicit On
Option Strict Off
Imports TradEPermit.UC

Public Class ArchieveInNonPaymentXML

    Public Shared Function WriteArchieveInNonPayment(ByVal objInNonPayment As InNonPayment) As String

        Dim strXML As New System.Text.StringBuilder
        Dim strPrefix As String

        ' Passed to every writer that takes a prefix, so all of those sections are written under
        ' inp.
        strPrefix = "inp"
        strXML.Append(HeaderXML.WriteHeader(objInNonPayment.Header, objInNonPayment.HeaderRemarks, objInNonPayment.HeaderCustomsProcedureCodes, strPrefix))
        strXML.Append(CargoXML.WriteCargo(objInNonPayment.Cargo, objInNonPayment.CargoTransportEquipments, strPrefix, ""))
        ' The header and footer bracket both transport writers, which read the same Transports
        ' collection for the inward and outward parts.
        strXML.Append(TransportXML.WriteTransportHeader(strPrefix))
        strXML.Append(TransportXML.WriteArchiveInTransport(objInNonPayment.Transports, strPrefix))
        strXML.Append(TransportXML.WriteArchiveOutTransport(objInNonPayment.Transports, strPrefix))
        strXML.Append(TransportXML.WriteTransportFooter(strPrefix))
        strXML.Append(PartyXML.WriteParty(objInNonPayment.Parties, objInNonPayment.Header, strPrefix))
        strXML.Append(LicenceXML.WriteLicence(objInNonPayment.Licences, strPrefix))
        strXML.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReference(objInNonPayment.SupportingDocRefs))
        strXML.Append(InvoiceXML.WriteInvoice(objInNonPayment.Invoices, strPrefix))
        strXML.Append(ItemXML.WriteItem(objInNonPayment.Items, strPrefix, "", ""))
        strXML.Append(SummaryXML.WriteSummary(objInNonPayment.Summary, strPrefix, "", ""))
        Return strXML.ToString()

    End Function

End Class
