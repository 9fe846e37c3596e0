Option Explicit On
Option Strict Off
Imports TradEPermit.UC

Public Class ArchieveInPaymentXML

    ''' <summary>
    ''' The declaration is taken ByRef, though the body itself never assigns it and only reads its
    ''' properties to pass them to the writers.
    ''' </summary>
    Public Shared Function WriteArchieveInPayment(ByRef objInPayment As InPayment) As String

        Dim strXML As New System.Text.StringBuilder
        Dim strPrefix As String

        strPrefix = "ipt"
        strXML.Append(HeaderXML.WriteHeader(objInPayment.Header, objInPayment.HeaderRemarks, objInPayment.HeaderCustomsProcedureCodes, strPrefix))
        strXML.Append(CargoXML.WriteCargo(objInPayment.Cargo, objInPayment.CargoTransportEquipments, strPrefix, ""))
        strXML.Append(TransportXML.WriteTransportHeader(strPrefix))
        strXML.Append(TransportXML.WriteArchiveInTransport(objInPayment.Transports, strPrefix))
        strXML.Append(TransportXML.WriteTransportFooter(strPrefix))
        strXML.Append(PartyXML.WriteParty(objInPayment.Parties, objInPayment.Header, strPrefix))
        strXML.Append(LicenceXML.WriteLicence(objInPayment.Licences, strPrefix))
        strXML.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReference(objInPayment.SupportingDocRefs))
        strXML.Append(InvoiceXML.WriteInvoice(objInPayment.Invoices, strPrefix))
        strXML.Append(ItemXML.WriteItem(objInPayment.Items, strPrefix, "", ""))
        strXML.Append(SummaryXML.WriteSummary(objInPayment.Summary, strPrefix, "", ""))
        Return strXML.ToString()

    End Function
End Class
