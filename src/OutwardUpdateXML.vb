''' <summary>
''' Builds the outward update message as XML text under the out prefix, either as a full amended
''' declaration or as a cancellation, with matching report variants. Each method joins the output of
''' the per-section writers in a fixed order, so the element order in the message follows the call
''' order. The declaration variant also takes a location category and address from the cargo and
''' passes them to the item and summary writers. The report variants pass no prefix and skip all
''' conditional checks.
''' </summary>
Public Class OutwardUpdateXML

    Public Shared Function WriteOutwardUpdate(ByVal objOutwardUpdate As TradEPermit.UC.OutwardUpdate) As String
        Dim sbOutwardUpdate As New System.Text.StringBuilder
        Dim strNamespace As String
        Dim strAddress_ID As String = String.Empty
        Dim strCategory As String = String.Empty
        strNamespace = "out"

        sbOutwardUpdate.Append("<out:OutwardUpdate>")
        sbOutwardUpdate.Append(UpdateXML.WriteUpdate(objOutwardUpdate.OutwardUpdate))
        sbOutwardUpdate.Append("<out:Declaration>")
        ' Header must not be Nothing, since the cargo writer below also reads its DeclarationType.
        sbOutwardUpdate.Append(HeaderXML.WriteHeader(objOutwardUpdate.Outward.Header, objOutwardUpdate.Outward.HeaderRemarks, objOutwardUpdate.Outward.HeaderCustomsProcedureCodes, strNamespace))
        sbOutwardUpdate.Append(CertificateXML.WriteCertificate(objOutwardUpdate.Outward.Certificate, strNamespace))
        sbOutwardUpdate.Append(CargoXML.WriteCargo(objOutwardUpdate.Outward.Cargo, objOutwardUpdate.Outward.CargoTransportEquipments, strNamespace, objOutwardUpdate.Outward.Header.DeclarationType))

        ' The transport wrapper is written only when the in or out transport writer returns text.
        ' Each writer is called twice, once to test and once to append, so both calls must give
        ' the same result for the same input.
        If Len(TransportXML.WriteInTransport(objOutwardUpdate.Outward.Transports, strNamespace)) > 0 Or _
        Len(TransportXML.WriteOutTransport(objOutwardUpdate.Outward.Transports, strNamespace)) > 0 Then
            sbOutwardUpdate.Append(TransportXML.WriteTransportHeader(strNamespace))
            sbOutwardUpdate.Append(TransportXML.WriteInTransport(objOutwardUpdate.Outward.Transports, strNamespace))
            sbOutwardUpdate.Append(TransportXML.WriteOutTransport(objOutwardUpdate.Outward.Transports, strNamespace))
            sbOutwardUpdate.Append(TransportXML.WriteTransportFooter(strNamespace))
        End If

        ' Party output is appended only when it is longer than 23 characters, and anything of 23
        ' or fewer is dropped. The writer is called a second time to get the text to append.
        If Len(PartyXML.WriteParty(objOutwardUpdate.Outward.Parties, objOutwardUpdate.Outward.Header, strNamespace)) > 23 Then
            sbOutwardUpdate.Append(PartyXML.WriteParty(objOutwardUpdate.Outward.Parties, objOutwardUpdate.Outward.Header, strNamespace))
        End If

        sbOutwardUpdate.Append(LicenceXML.WriteLicence(objOutwardUpdate.Outward.Licences, strNamespace))
        sbOutwardUpdate.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReference(objOutwardUpdate.Outward.SupportingDocRefs))

        ' With no cargo, the category and address stay empty. Trim of Nothing in VB gives an empty
        ' string, so missing codes or categories do not throw here.
        If (Not (objOutwardUpdate.Outward.Cargo Is Nothing)) Then
            If (Trim(objOutwardUpdate.Outward.Cargo.ReleaseLocationCategory) = "TFC") Then
                strCategory = objOutwardUpdate.Outward.Cargo.ReleaseLocationCategory
            End If
            ' The test uses the trimmed value but the untrimmed one is stored. When both
            ' categories match, the receipt one wins because it is assigned last.
            If (Trim(objOutwardUpdate.Outward.Cargo.ReceiptLocationCategory) = "TFC") Then
                strCategory = objOutwardUpdate.Outward.Cargo.ReceiptLocationCategory
            End If

            If Trim(objOutwardUpdate.Outward.Cargo.ReceiptLocationCode).StartsWith("FP") Then
                strAddress_ID = objOutwardUpdate.Outward.Cargo.ReceiptLocationCode
            End If
            ' Release is checked after receipt, so if both codes start with FP the release code is
            ' used; for example, receipt FP1 and release FP2 yield FP2.
            If Trim(objOutwardUpdate.Outward.Cargo.ReleaseLocationCode).StartsWith("FP") Then
                strAddress_ID = objOutwardUpdate.Outward.Cargo.ReleaseLocationCode
            End If
        End If

        sbOutwardUpdate.Append(ItemXML.WriteItem(objOutwardUpdate.Outward.Items, strNamespace, strAddress_ID, strCategory))
        ' The summary receives the address but an empty category, while the items above receive
        ' both.
        sbOutwardUpdate.Append(SummaryXML.WriteSummary(objOutwardUpdate.Outward.Summary, strNamespace, strAddress_ID, String.Empty))

        sbOutwardUpdate.Append("</out:Declaration>")
        sbOutwardUpdate.Append("</out:OutwardUpdate>")
        Return sbOutwardUpdate.ToString

    End Function

    ''' <summary>
    ''' Cancellation form: the update block is followed by the cancellation block, with no
    ''' Declaration wrapper.
    ''' </summary>
    Public Shared Function WriteOutwardUpdate(ByVal objUpdate As TradEPermit.UC.Update, ByVal objHeader As TradEPermit.UC.Header, ByVal objParty As TradEPermit.UC.Party) As String
        Dim sbOutwardUpdate As New System.Text.StringBuilder
        sbOutwardUpdate.Append("<out:OutwardUpdate>")
        sbOutwardUpdate.Append(UpdateXML.WriteUpdate(objUpdate))
        sbOutwardUpdate.Append(CancellationXML.WriteCancellation(objHeader, objParty))
        sbOutwardUpdate.Append("</out:OutwardUpdate>")
        Return sbOutwardUpdate.ToString
    End Function

    ''' <summary>
    ''' Report form of the full update: the same sections in the same order, but with no Declaration
    ''' wrapper and no prefix argument. It has no transport or party length checks and no location
    ''' address or category, and the items get Nothing.
    ''' </summary>
    Public Shared Function WriteOutwardUpdateReport(ByVal objOutwardUpdate As TradEPermit.UC.OutwardUpdate) As String
        Dim sbOutwardUpdateReport As New System.Text.StringBuilder
        Dim strNamespace As String
        strNamespace = "out"

        sbOutwardUpdateReport.Append("<out:OutwardUpdate>")
        sbOutwardUpdateReport.Append(UpdateXML.WriteUpdateReport(objOutwardUpdate.OutwardUpdate))
        sbOutwardUpdateReport.Append(HeaderXML.WriteHeaderReport(objOutwardUpdate.Outward.Header, objOutwardUpdate.Outward.HeaderRemarks, objOutwardUpdate.Outward.HeaderCustomsProcedureCodes))
        sbOutwardUpdateReport.Append(CertificateXML.WriteCertificateReport(objOutwardUpdate.Outward.Certificate))
        sbOutwardUpdateReport.Append(CargoXML.WriteCargoReport(objOutwardUpdate.Outward.Cargo, objOutwardUpdate.Outward.CargoTransportEquipments))
        sbOutwardUpdateReport.Append(TransportXML.WriteTransportReport(objOutwardUpdate.Outward.Transports))
        sbOutwardUpdateReport.Append(PartyXML.WritePartyReport(objOutwardUpdate.Outward.Parties, objOutwardUpdate.Outward.Header))
        sbOutwardUpdateReport.Append(LicenceXML.WriteLicenceReport(objOutwardUpdate.Outward.Licences))
        sbOutwardUpdateReport.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReferenceReport(objOutwardUpdate.Outward.SupportingDocRefs))
        sbOutwardUpdateReport.Append(ItemXML.WriteItemReport(objOutwardUpdate.Outward.Items, Nothing))
        sbOutwardUpdateReport.Append(SummaryXML.WriteSummaryReport(objOutwardUpdate.Outward.Summary))

        sbOutwardUpdateReport.Append("</out:OutwardUpdate>")
        Return sbOutwardUpdateReport.ToString
    End Function

    Public Shared Function WriteOutwardUpdateReport(ByVal objUpdate As TradEPermit.UC.Update, ByVal objHeader As TradEPermit.UC.Header, ByVal objParty As TradEPermit.UC.Party) As String
        Dim sbOutwardUpdateReport As New System.Text.StringBuilder
        sbOutwardUpdateReport.Append("<out:OutwardUpdate>")
        sbOutwardUpdateReport.Append(UpdateXML.WriteUpdateReport(objUpdate))
        sbOutwardUpdateReport.Append(CancellationXML.WriteCancellationReport(objHeader, objParty))
        sbOutwardUpdateReport.Append("</out:OutwardUpdate>")
        Return sbOutwardUpdateReport.ToString
    End Function

End Class
