Option Explicit On
Option Strict Off
Imports TradEPermit.UC

Public Class ArchieveOutwardXML

    Public Shared Function WriteArchieveOutward(ByVal objOutward As Outward) As String

        Dim strXML As New System.Text.StringBuilder
        Dim strPrefix As String

        strPrefix = "out"
        strXML.Append(HeaderXML.WriteHeader(objOutward.Header, objOutward.HeaderRemarks, objOutward.HeaderCustomsProcedureCodes, strPrefix))
        strXML.Append(CertificateXML.WriteCertificate(objOutward.Certificate, strPrefix))
        strXML.Append(CargoXML.WriteCargo(objOutward.Cargo, objOutward.CargoTransportEquipments, strPrefix, ""))
        ' Inward and outward transports both come from one Transports collection and share a
        ' single header and footer pair.
        strXML.Append(TransportXML.WriteTransportHeader(strPrefix))
        strXML.Append(TransportXML.WriteArchiveInTransport(objOutward.Transports, strPrefix))
        strXML.Append(TransportXML.WriteArchiveOutTransport(objOutward.Transports, strPrefix))
        strXML.Append(TransportXML.WriteTransportFooter(strPrefix))
        strXML.Append(PartyXML.WriteParty(objOutward.Parties, objOutward.Header, strPrefix))
        strXML.Append(LicenceXML.WriteLicence(objOutward.Licences, strPrefix))
        strXML.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReference(objOutward.SupportingDocRefs))
        strXML.Append(ItemXML.WriteItem(objOutward.Items, strPrefix, "", ""))
        strXML.Append(SummaryXML.WriteSummary(objOutward.Summary, strPrefix, "", ""))
        Return strXML.ToString()

    End Function

End Class
