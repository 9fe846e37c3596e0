' Assembles the XML text of a transhipment movement update under the tnp prefix by concatenating
' fragments from the section writers for update, header, cargo, transport, party, licence,
' supporting documents, items and summary. Two overloads produce the submission form: one wraps a
' full declaration, and the other pairs the update with a cancellation instead. The two Report
' overloads mirror them, calling each section's report writer and appending every section
' unconditionally, with no Declaration wrapper or code argument. The order of appends in each
' method fixes the element order of the output.
Imports System.Text
Imports TradEPermit.UC

Public Class TranshipmentMovementUpdateXML

    ''' <summary>
    ''' The update element comes before the Declaration, which holds the sections in the order
    ''' appended here. The free-port and TFC codes found from the cargo locations must be worked out
    ''' before the item and summary writers run, since both receive them.
    ''' </summary>
    Public Shared Function WriteTranshipmentMovementUpdate(ByVal objTransphipmentMovementUpdate As TranshipmentMovementUpdate) As String
        Dim strBuilder As New StringBuilder
        Dim strCode As String
        Dim strFPCCode, strTFCCode As String

        strCode = "tnp"
        strBuilder.Append("<tnp:TranshipmentMovementUpdate>")
        strBuilder.Append(UpdateXML.WriteUpdate(objTransphipmentMovementUpdate.TranshipmentMovementUpdate))
        strBuilder.Append("<tnp:Declaration>")
        strBuilder.Append(HeaderXML.WriteHeader(objTransphipmentMovementUpdate.TranshipmentMovement.Header, objTransphipmentMovementUpdate.TranshipmentMovement.HeaderRemarks, objTransphipmentMovementUpdate.TranshipmentMovement.HeaderCustomsProcedureCodes, strCode))
        strBuilder.Append(CargoXML.WriteCargo(objTransphipmentMovementUpdate.TranshipmentMovement.Cargo, objTransphipmentMovementUpdate.TranshipmentMovement.CargoTransportEquipments, strCode, ""))
        ' Each transport writer runs twice, once to test for output and once to append it. The
        ' wrapper from WriteTransportHeader and WriteTransportFooter therefore appears only when
        ' an inbound or outbound transport produced text.
        If Len(TransportXML.WriteInTransport(objTransphipmentMovementUpdate.TranshipmentMovement.Transports, strCode)) > 0 Or Len(TransportXML.WriteOutTransport(objTransphipmentMovementUpdate.TranshipmentMovement.Transports, strCode)) > 0 Then
            strBuilder.Append(TransportXML.WriteTransportHeader(strCode))
            strBuilder.Append(TransportXML.WriteInTransport(objTransphipmentMovementUpdate.TranshipmentMovement.Transports, strCode))
            strBuilder.Append(TransportXML.WriteOutTransport(objTransphipmentMovementUpdate.TranshipmentMovement.Transports, strCode))
            strBuilder.Append(TransportXML.WriteTransportFooter(strCode))
        End If
        ' The party fragment is built twice and appended only when it is longer than 23
        ' characters, so shorter output is left out.
        If Len(PartyXML.WriteParty(objTransphipmentMovementUpdate.TranshipmentMovement.Parties, objTransphipmentMovementUpdate.TranshipmentMovement.Header, strCode)) > 23 Then strBuilder.Append(PartyXML.WriteParty(objTransphipmentMovementUpdate.TranshipmentMovement.Parties, objTransphipmentMovementUpdate.TranshipmentMovement.Header, strCode))
        strBuilder.Append(LicenceXML.WriteLicence(objTransphipmentMovementUpdate.TranshipmentMovement.Licences, strCode))
        strBuilder.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReference(objTransphipmentMovementUpdate.TranshipmentMovement.SupportingDocRefs))

        strFPCCode = String.Empty
        strTFCCode = String.Empty
        ' With no cargo, both codes stay empty. Visual Basic's Trim returns an empty string for
        ' Nothing, so a missing category or code does not throw here.
        If Not (objTransphipmentMovementUpdate.TranshipmentMovement.Cargo Is Nothing) Then
            If Trim(objTransphipmentMovementUpdate.TranshipmentMovement.Cargo.ReleaseLocationCategory) = "TFC" Then
                strTFCCode = objTransphipmentMovementUpdate.TranshipmentMovement.Cargo.ReleaseLocationCategory
            End If
            ' A category of "TFC" on either location sets strTFCCode to the category value as
            ' stored, not trimmed. The receipt test runs second, so its value is the one kept when
            ' both match.
            If Trim(objTransphipmentMovementUpdate.TranshipmentMovement.Cargo.ReceiptLocationCategory) = "TFC" Then
                strTFCCode = objTransphipmentMovementUpdate.TranshipmentMovement.Cargo.ReceiptLocationCategory
            End If
            If Trim(objTransphipmentMovementUpdate.TranshipmentMovement.Cargo.ReceiptLocationCode).StartsWith("FP") Then
                strFPCCode = objTransphipmentMovementUpdate.TranshipmentMovement.Cargo.ReceiptLocationCode
            End If
            ' The release test runs last, so it wins when both codes start with "FP": receipt
            ' "FP01" and release "FP02" give strFPCCode = "FP02". StartsWith is case-sensitive and
            ' applies after trimming, but the stored, untrimmed code is what is passed on.
            If Trim(objTransphipmentMovementUpdate.TranshipmentMovement.Cargo.ReleaseLocationCode).StartsWith("FP") Then
                strFPCCode = objTransphipmentMovementUpdate.TranshipmentMovement.Cargo.ReleaseLocationCode
            End If
        End If

        strBuilder.Append(ItemXML.WriteItem(objTransphipmentMovementUpdate.TranshipmentMovement.Items, strCode, strFPCCode, strTFCCode))
        ' With code tnp, WriteSummary writes the item count, CIF/FOB value, outer pack and weight,
        ' but no tariff or refund groups.
        strBuilder.Append(SummaryXML.WriteSummary(objTransphipmentMovementUpdate.TranshipmentMovement.Summary, strCode, strFPCCode, strTFCCode))
        strBuilder.Append("</tnp:Declaration>")
        strBuilder.Append("</tnp:TranshipmentMovementUpdate>")
        Return strBuilder.ToString
    End Function

    ''' <summary>
    ''' Cancellation form: the update is followed by the cancellation fragment built from the header
    ''' and party, with no Declaration element.
    ''' </summary>
    Public Shared Function WriteTranshipmentMovementUpdate(ByVal objUpdate As Update, ByVal objHeader As Header, ByVal objParty As Party) As String
        Dim strBuilder As New StringBuilder

        strBuilder.Append("<tnp:TranshipmentMovementUpdate>")
        strBuilder.Append(UpdateXML.WriteUpdate(objUpdate))
        strBuilder.Append(CancellationXML.WriteCancellation(objHeader, objParty))
        strBuilder.Append("</tnp:TranshipmentMovementUpdate>")
        Return strBuilder.ToString
    End Function

    Public Shared Function WriteTranshipmentMovementUpdateReport(ByVal objTransphipmentMovementUpdate As TranshipmentMovementUpdate) As String
        Dim strBuilder As New StringBuilder
        Dim strCode As String
        strCode = "tnp"
        strBuilder.Append("<tnp:TranshipmentMovementUpdate>")
        strBuilder.Append(UpdateXML.WriteUpdateReport(objTransphipmentMovementUpdate.TranshipmentMovementUpdate))
        strBuilder.Append(HeaderXML.WriteHeaderReport(objTransphipmentMovementUpdate.TranshipmentMovement.Header, objTransphipmentMovementUpdate.TranshipmentMovement.HeaderRemarks, objTransphipmentMovementUpdate.TranshipmentMovement.HeaderCustomsProcedureCodes))
        strBuilder.Append(CargoXML.WriteCargoReport(objTransphipmentMovementUpdate.TranshipmentMovement.Cargo, objTransphipmentMovementUpdate.TranshipmentMovement.CargoTransportEquipments))
        strBuilder.Append(TransportXML.WriteTransportReport(objTransphipmentMovementUpdate.TranshipmentMovement.Transports))
        strBuilder.Append(PartyXML.WritePartyReport(objTransphipmentMovementUpdate.TranshipmentMovement.Parties, objTransphipmentMovementUpdate.TranshipmentMovement.Header))
        strBuilder.Append(LicenceXML.WriteLicenceReport(objTransphipmentMovementUpdate.TranshipmentMovement.Licences))
        strBuilder.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReferenceReport(objTransphipmentMovementUpdate.TranshipmentMovement.SupportingDocRefs))
        strBuilder.Append(ItemXML.WriteItemReport(objTransphipmentMovementUpdate.TranshipmentMovement.Items, Nothing))
        strBuilder.Append(SummaryXML.WriteSummaryReport(objTransphipmentMovementUpdate.TranshipmentMovement.Summary))

        strBuilder.Append("</tnp:TranshipmentMovementUpdate>")

        Return strBuilder.ToString
    End Function

    ''' <summary>
    ''' Report counterpart of the cancellation form, using the report writers of the update and
    ''' cancellation sections.
    ''' </summary>
    Public Shared Function WriteTranshipmentMovementUpdateReport(ByVal objUpdate As Update, ByVal objHeader As Header, ByVal objParty As Party) As String
        Dim strBuilder As New StringBuilder

        strBuilder.Append("<tnp:TranshipmentMovementUpdate>")
        strBuilder.Append(UpdateXML.WriteUpdateReport(objUpdate))
        strBuilder.Append(CancellationXML.WriteCancellationReport(objHeader, objParty))
        strBuilder.Append("</tnp:TranshipmentMovementUpdate>")
        Return strBuilder.ToString
    End Function

End Class
