Option Explicit On
Option Strict Off
Imports TradEPermit.UC

Public Class ArchieveTranshipmentMovementUpdateXML

    Public Shared Function WriteArchieveTranshipmentMovementUpdate(ByVal objTransphipmentMovementUpdate As TranshipmentMovementUpdate) As String

        Dim strXML As New System.Text.StringBuilder
        Dim strPrefix As String

        strPrefix = "tnp"
        ' Precedes the Declaration opening tag, so the update data is written ahead of the
        ' declaration as a sibling, not as a child of it.
        strXML.Append(UpdateXML.WriteUpdate(objTransphipmentMovementUpdate.TranshipmentMovementUpdate))
        strXML.Append("<tnp:Declaration>")
        strXML.Append(HeaderXML.WriteHeader(objTransphipmentMovementUpdate.TranshipmentMovement.Header, objTransphipmentMovementUpdate.TranshipmentMovement.HeaderRemarks, objTransphipmentMovementUpdate.TranshipmentMovement.HeaderCustomsProcedureCodes, strPrefix))
        strXML.Append(CargoXML.WriteCargo(objTransphipmentMovementUpdate.TranshipmentMovement.Cargo, objTransphipmentMovementUpdate.TranshipmentMovement.CargoTransportEquipments, strPrefix, ""))
        ' The header and footer enclose both transport writers, which read the same Transports
        ' collection.
        strXML.Append(TransportXML.WriteTransportHeader(strPrefix))
        strXML.Append(TransportXML.WriteArchiveInTransport(objTransphipmentMovementUpdate.TranshipmentMovement.Transports, strPrefix))
        strXML.Append(TransportXML.WriteArchiveOutTransport(objTransphipmentMovementUpdate.TranshipmentMovement.Transports, strPrefix))
        strXML.Append(TransportXML.WriteTransportFooter(strPrefix))
        strXML.Append(PartyXML.WriteParty(objTransphipmentMovementUpdate.TranshipmentMovement.Parties, objTransphipmentMovementUpdate.TranshipmentMovement.Header, strPrefix))
        strXML.Append(LicenceXML.WriteLicence(objTransphipmentMovementUpdate.TranshipmentMovement.Licences, strPrefix))
        strXML.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReference(objTransphipmentMovementUpdate.TranshipmentMovement.SupportingDocRefs))
        strXML.Append(ItemXML.WriteItem(objTransphipmentMovementUpdate.TranshipmentMovement.Items, strPrefix, "", ""))
        strXML.Append(SummaryXML.WriteSummary(objTransphipmentMovementUpdate.TranshipmentMovement.Summary, strPrefix, "", ""))
        ' Closes the element opened before the header, so sections added later must go above this
        ' line.
        strXML.Append("</tnp:Declaration>")
        Return strXML.ToString()

    End Function
End Class
