Option Explicit On
Option Strict Off
Imports TradEPermit.UC

Public Class ArchieveOutwardUpdateXML

    Public Shared Function WriteArchieveOutwardUpdate(ByVal objOutwardUpdate As OutwardUpdate) As String

        Dim strXML As New System.Text.StringBuilder
        Dim strPrefix As String

        strPrefix = "out"
        ' Kept outside and ahead of the Declaration element, so the update data is a sibling of
        ' the declaration.
        strXML.Append(UpdateXML.WriteUpdate(objOutwardUpdate.OutwardUpdate))
        strXML.Append("<out:Declaration>")
        strXML.Append(HeaderXML.WriteHeader(objOutwardUpdate.Outward.Header, objOutwardUpdate.Outward.HeaderRemarks, objOutwardUpdate.Outward.HeaderCustomsProcedureCodes, strPrefix))
        ' Placed straight after the header, matching the order used when an Outward is archived
        ' without an update.
        strXML.Append(CertificateXML.WriteCertificate(objOutwardUpdate.Outward.Certificate, strPrefix))
        strXML.Append(CargoXML.WriteCargo(objOutwardUpdate.Outward.Cargo, objOutwardUpdate.Outward.CargoTransportEquipments, strPrefix, ""))
        strXML.Append(TransportXML.WriteTransportHeader(strPrefix))
        strXML.Append(TransportXML.WriteArchiveInTransport(objOutwardUpdate.Outward.Transports, strPrefix))
        strXML.Append(TransportXML.WriteArchiveOutTransport(objOutwardUpdate.Outward.Transports, strPrefix))
        strXML.Append(TransportXML.WriteTransportFooter(strPrefix))
        strXML.Append(PartyXML.WriteParty(objOutwardUpdate.Outward.Parties, objOutwardUpdate.Outward.Header, strPrefix))
        strXML.Append(LicenceXML.WriteLicence(objOutwardUpdate.Outward.Licences, strPrefix))
        strXML.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReference(objOutwardUpdate.Outward.SupportingDocRefs))
        strXML.Append(ItemXML.WriteItem(objOutwardUpdate.Outward.Items, strPrefix, "", ""))
        strXML.Append(SummaryXML.WriteSummary(objOutwardUpdate.Outward.Summary, strPrefix, "", ""))
        ' Closes the element opened before the header, so new sections must be appended above it.
        strXML.Append("</out:Declaration>")
        Return strXML.ToString()

    End Function
End Class
