Option Explicit On
Option Strict Off
Imports TradEPermit.UC

Public Class ArchieveTranshipmentMovementXML

    Public Shared Function WriteArchieveTranshipmentMovement(ByVal objTranshipmentMovement As TranshipmentMovement) As String

        Dim strXML As New System.Text.StringBuilder
        Dim strPrefix As String

        strPrefix = "tnp"
        strXML.Append(HeaderXML.WriteHeader(objTranshipmentMovement.Header, objTranshipmentMovement.HeaderRemarks, objTranshipmentMovement.HeaderCustomsProcedureCodes, strPrefix))
        strXML.Append(CargoXML.WriteCargo(objTranshipmentMovement.Cargo, objTranshipmentMovement.CargoTransportEquipments, strPrefix, ""))
        ' The transport header and footer wrap the inward and outward writers, which both read the
        ' one Transports collection.
        strXML.Append(TransportXML.WriteTransportHeader(strPrefix))
        strXML.Append(TransportXML.WriteArchiveInTransport(objTranshipmentMovement.Transports, strPrefix))
        strXML.Append(TransportXML.WriteArchiveOutTransport(objTranshipmentMovement.Transports, strPrefix))
        strXML.Append(TransportXML.WriteTransportFooter(strPrefix))
        strXML.Append(PartyXML.WriteParty(objTranshipmentMovement.Parties, objTranshipmentMovement.Header, strPrefix))
        strXML.Append(LicenceXML.WriteLicence(objTranshipmentMovement.Licences, strPrefix))
        strXML.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReference(objTranshipmentMovement.SupportingDocRefs))
        strXML.Append(ItemXML.WriteItem(objTranshipmentMovement.Items, strPrefix, "", ""))
        strXML.Append(SummaryXML.WriteSummary(objTranshipmentMovement.Summary, strPrefix, "", ""))
        Return strXML.ToString()

    End Function
End Class
