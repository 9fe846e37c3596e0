''' <summary>
''' Builds the outward declaration as XML text rooted at out:Outward, in a full form and a report
''' form. The full form appends the header, certificate, cargo, transport, party, licence,
''' supporting document, item and summary sections in that order. It also derives a location
''' category and address from the cargo for the item and summary writers.
''' </summary>
Public Class OutwardXML

    Public Shared Function WriteOutward(ByVal objOutward As TradEPermit.UC.Outward) As String
        Dim sbOutward As New System.Text.StringBuilder
        Dim strNamespace As String
        Dim strAddress_ID As String = String.Empty
        Dim strCategory As String = String.Empty
        strNamespace = "out"

        sbOutward.Append("<out:Outward>")
        sbOutward.Append(HeaderXML.WriteHeader(objOutward.Header, objOutward.HeaderRemarks, objOutward.HeaderCustomsProcedureCodes, strNamespace))
        sbOutward.Append(CertificateXML.WriteCertificate(objOutward.Certificate, strNamespace))
        ' Reads Header.DeclarationType, so Header must be set before this call.
        sbOutward.Append(CargoXML.WriteCargo(objOutward.Cargo, objOutward.CargoTransportEquipments, strNamespace, objOutward.Header.DeclarationType))

        ' The transport wrapper is written only when the in or out transport text is non-empty.
        ' Both writers run twice, once to test and once to append.
        If Len(TransportXML.WriteInTransport(objOutward.Transports, strNamespace)) > 0 Or _
         Len(TransportXML.WriteOutTransport(objOutward.Transports, strNamespace)) > 0 Then
            sbOutward.Append(TransportXML.WriteTransportHeader(strNamespace))
            sbOutward.Append(TransportXML.WriteInTransport(objOutward.Transports, strNamespace))
            sbOutward.Append(TransportXML.WriteOutTransport(objOutward.Transports, strNamespace))
            sbOutward.Append(TransportXML.WriteTransportFooter(strNamespace))
        End If

        ' Party text of 23 or fewer characters is left out entirely.
        If Len(PartyXML.WriteParty(objOutward.Parties, objOutward.Header, strNamespace)) > 23 Then
            sbOutward.Append(PartyXML.WriteParty(objOutward.Parties, objOutward.Header, strNamespace))
        End If

        sbOutward.Append(LicenceXML.WriteLicence(objOutward.Licences, strNamespace))
        sbOutward.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReference(objOutward.SupportingDocRefs))

        ' The category is set only when a trimmed category equals TFC, with receipt overriding
        ' release. The address is set only when a trimmed code starts with FP, with release
        ' overriding receipt. The stored values are untrimmed.
        If (Not (objOutward.Cargo Is Nothing)) Then
            If (Trim(objOutward.Cargo.ReleaseLocationCategory) = "TFC") Then
                strCategory = objOutward.Cargo.ReleaseLocationCategory
            End If
            If (Trim(objOutward.Cargo.ReceiptLocationCategory) = "TFC") Then
                strCategory = objOutward.Cargo.ReceiptLocationCategory
            End If

            If Trim(objOutward.Cargo.ReceiptLocationCode).StartsWith("FP") Then
                strAddress_ID = objOutward.Cargo.ReceiptLocationCode
            End If
            If Trim(objOutward.Cargo.ReleaseLocationCode).StartsWith("FP") Then
                strAddress_ID = objOutward.Cargo.ReleaseLocationCode
            End If
        End If

        sbOutward.Append(ItemXML.WriteItem(objOutward.Items, strNamespace, strAddress_ID, strCategory))
        ' The summary gets the address and an empty category, while the items get both.
        sbOutward.Append(SummaryXML.WriteSummary(objOutward.Summary, strNamespace, strAddress_ID, String.Empty))
        sbOutward.Append("</out:Outward>")
        Return sbOutward.ToString

    End Function

    ''' <summary>
    ''' Report form: every section is appended with no prefix argument and no length checks, and the
    ''' items get Nothing in place of the second argument.
    ''' </summary>
    Public Shared Function WriteOutwardReport(ByVal objOutward As TradEPermit.UC.Outward) As String
        Dim sbOutwardReport As New System.Text.StringBuilder
        Dim strNamespace As String

        strNamespace = "out"

        sbOutwardReport.Append("<out:Outward>")
        sbOutwardReport.Append(HeaderXML.WriteHeaderReport(objOutward.Header, objOutward.HeaderRemarks, objOutward.HeaderCustomsProcedureCodes))
        sbOutwardReport.Append(CertificateXML.WriteCertificateReport(objOutward.Certificate))
        sbOutwardReport.Append(CargoXML.WriteCargoReport(objOutward.Cargo, objOutward.CargoTransportEquipments))
        sbOutwardReport.Append(TransportXML.WriteTransportReport(objOutward.Transports))
        sbOutwardReport.Append(PartyXML.WritePartyReport(objOutward.Parties, objOutward.Header))
        sbOutwardReport.Append(LicenceXML.WriteLicenceReport(objOutward.Licences))
        sbOutwardReport.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReferenceReport(objOutward.SupportingDocRefs))
        sbOutwardReport.Append(ItemXML.WriteItemReport(objOutward.Items, Nothing))
        sbOutwardReport.Append(SummaryXML.WriteSummaryReport(objOutward.Summary))
        sbOutwardReport.Append("</out:Outward>")
        Return sbOutwardReport.ToString

    End Function

End Class
