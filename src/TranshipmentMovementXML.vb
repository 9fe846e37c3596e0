''' <summary>
''' Builds a transhipment movement as an XML string by wrapping sections from the header, cargo,
''' transport, party, licence, supporting document, item and summary writers in a
''' tnp:TranshipmentMovement element. Each section is appended in a fixed order, so the order of
''' calls sets the order of elements. The first function passes the "tnp" prefix to most writers and
''' works out two cargo location values for the item and summary writers. The report function
''' follows the same path through the report writers without that location step. Both functions are
''' shared and keep no state.
''' </summary>
Public Class TranshipmentMovementXML


    ''' <summary>
    '''  Outputs the XML for a TranshipmentMovement structure
    ''' </summary>
    ''' <param name="objTranshipmentMovement">TranshipmentMovement Structure</param>
    ''' <returns>XML string</returns>
    Public Shared Function WriteTranshipmentMovement(ByVal objTranshipmentMovement As TradEPermit.UC.TranshipmentMovement) As String
        Dim sbXML As New System.Text.StringBuilder
        ' Passed to most writers so that their elements use the same prefix as the hard-coded root
        ' tags; changing it means changing both root tags as well.
        Dim strPrefix As String = "tnp"
        ' Both values stay empty unless the cargo checks below match.
        Dim strNFPlaceOfUnloadingIdentifier As String = String.Empty
        Dim strReleaseLocationCategory As String = String.Empty

        sbXML.Append("<tnp:TranshipmentMovement>")

        sbXML.Append(HeaderXML.WriteHeader(objTranshipmentMovement.Header, objTranshipmentMovement.HeaderRemarks, objTranshipmentMovement.HeaderCustomsProcedureCodes, strPrefix))

        sbXML.Append(CargoXML.WriteCargo(objTranshipmentMovement.Cargo, objTranshipmentMovement.CargoTransportEquipments, strPrefix, ""))

        ' Or does not short-circuit, so both writers run here and run again below. If both return
        ' empty strings, no transport header or footer is written.
        If Len(TransportXML.WriteInTransport(objTranshipmentMovement.Transports, strPrefix)) > 0 Or Len(TransportXML.WriteOutTransport(objTranshipmentMovement.Transports, strPrefix)) > 0 Then
            sbXML.Append(TransportXML.WriteTransportHeader(strPrefix))

            sbXML.Append(TransportXML.WriteInTransport(objTranshipmentMovement.Transports, strPrefix))

            sbXML.Append(TransportXML.WriteOutTransport(objTranshipmentMovement.Transports, strPrefix))

            sbXML.Append(TransportXML.WriteTransportFooter(strPrefix))
        End If

        'Output the Party XML, but only if it's more than just the Representative Party
        If Len(PartyXML.WriteParty(objTranshipmentMovement.Parties, objTranshipmentMovement.Header, strPrefix)) > 23 Then
            ' The writer is called a second time, so this relies on it returning the same text as
            ' in the test above.
            sbXML.Append(PartyXML.WriteParty(objTranshipmentMovement.Parties, objTranshipmentMovement.Header, strPrefix))
        End If

        sbXML.Append(LicenceXML.WriteLicence(objTranshipmentMovement.Licences, strPrefix))

        sbXML.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReference(objTranshipmentMovement.SupportingDocRefs))

        ' With no Cargo, both derived values stay empty and are still passed on.
        If Not objTranshipmentMovement.Cargo Is Nothing Then
            If Trim(objTranshipmentMovement.Cargo.ReleaseLocationCategory) = "TFC" Then
                strReleaseLocationCategory = objTranshipmentMovement.Cargo.ReleaseLocationCategory
            End If
            ' The receipt check runs second, so when both categories trim to "TFC", the receipt
            ' value is kept, untrimmed.
            If Trim(objTranshipmentMovement.Cargo.ReceiptLocationCategory) = "TFC" Then
                strReleaseLocationCategory = objTranshipmentMovement.Cargo.ReceiptLocationCategory
            End If

            If Trim(objTranshipmentMovement.Cargo.ReceiptLocationCode).StartsWith("FP") Then
                strNFPlaceOfUnloadingIdentifier = objTranshipmentMovement.Cargo.ReceiptLocationCode
            End If
            ' The release check runs second, so when both codes start with "FP", the release code
            ' wins. Trim is used only for the test; the stored value keeps any spaces.
            If Trim(objTranshipmentMovement.Cargo.ReleaseLocationCode).StartsWith("FP") Then
                strNFPlaceOfUnloadingIdentifier = objTranshipmentMovement.Cargo.ReleaseLocationCode
            End If

        End If

        ' Items get both derived values, while the summary below gets only the place identifier.
        sbXML.Append(ItemXML.WriteItem(objTranshipmentMovement.Items, strPrefix, strNFPlaceOfUnloadingIdentifier, strReleaseLocationCategory))

        sbXML.Append(SummaryXML.WriteSummary(objTranshipmentMovement.Summary, strPrefix, strNFPlaceOfUnloadingIdentifier, ""))

        sbXML.Append("</tnp:TranshipmentMovement>")

        Return sbXML.ToString
    End Function


    ''' <summary>
    ''' Report variant: the report writers take no prefix, and no cargo location values are derived.
    ''' </summary>
    Public Shared Function WriteTranshipmentMovementReport(ByVal objTranshipmentMovement As TradEPermit.UC.TranshipmentMovement) As String
        Dim sbXML As New System.Text.StringBuilder
        Dim strPrefix As String = "tnp"
        sbXML.Append("<tnp:TranshipmentMovement>")

        sbXML.Append(HeaderXML.WriteHeaderReport(objTranshipmentMovement.Header, objTranshipmentMovement.HeaderRemarks, objTranshipmentMovement.HeaderCustomsProcedureCodes))

        sbXML.Append(CargoXML.WriteCargoReport(objTranshipmentMovement.Cargo, objTranshipmentMovement.CargoTransportEquipments))

        ' Only WriteTransportReport output is appended; the prefixed WriteOutTransport result is
        ' used only in this test.
        If Len(TransportXML.WriteTransportReport(objTranshipmentMovement.Transports)) > 0 Or Len(TransportXML.WriteOutTransport(objTranshipmentMovement.Transports, strPrefix)) > 0 Then
            sbXML.Append(TransportXML.WriteTransportReport(objTranshipmentMovement.Transports))
        End If

        'Output the Party XML, but only if it's more than just the Representative Party
        If Len(PartyXML.WritePartyReport(objTranshipmentMovement.Parties, objTranshipmentMovement.Header)) > 23 Then
            sbXML.Append(PartyXML.WritePartyReport(objTranshipmentMovement.Parties, objTranshipmentMovement.Header))
        End If

        sbXML.Append(LicenceXML.WriteLicenceReport(objTranshipmentMovement.Licences))

        sbXML.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReferenceReport(objTranshipmentMovement.SupportingDocRefs))

        ' Nothing is passed as the second argument, in place of any derived location value.
        sbXML.Append(ItemXML.WriteItemReport(objTranshipmentMovement.Items, Nothing))

        sbXML.Append(SummaryXML.WriteSummaryReport(objTranshipmentMovement.Summary))

        sbXML.Append("</tnp:TranshipmentMovement>")

        Return sbXML.ToString
    End Function
End Class
