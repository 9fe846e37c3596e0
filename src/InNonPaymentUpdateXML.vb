' Builds the XML text for an inbound non-payment declaration update by joining fragments from
' shared writer classes inside an inp:InNonPaymentUpdate element. The full overload writes the
' update fragment, then a Declaration element holding the header, cargo, transport, party,
' licence, supporting document, invoice, item and summary fragments in that order. The
' cancellation overload writes only the update fragment followed by a cancellation fragment. The
' Report overloads keep the same order but use the report writers, which take no namespace prefix,
' and add no Declaration wrapper. Nothing is kept between calls.
Imports System.Text
Public Class InNonPaymentUpdateXML

    ''' <summary>
    ''' The prefix in strNamespace is passed to each declaration writer, so the child elements carry
    ''' the same inp prefix as the wrapper. The update fragment comes before the Declaration element
    ''' is opened.
    ''' </summary>
    Public Shared Function WriteInNonPaymentUpdate(ByVal objInNonPaymentUpdate As TradEPermit.UC.InNonPaymentUpdate) As String
        Dim sbXML As New StringBuilder
        Dim strNamespace As String = "inp"
        sbXML.Append("<" & strNamespace & ":InNonPaymentUpdate>")
        sbXML.Append(UpdateXML.WriteUpdate(objInNonPaymentUpdate.InNonPaymentUpdate))
        sbXML.Append("<" & strNamespace & ":Declaration>")
        sbXML.Append(HeaderXML.WriteHeader(objInNonPaymentUpdate.InNonPayment.Header, objInNonPaymentUpdate.InNonPayment.HeaderRemarks, objInNonPaymentUpdate.InNonPayment.HeaderCustomsProcedureCodes, strNamespace))
        ' Reading Header.DeclarationType throws a NullReferenceException when Header is Nothing,
        ' so the nested declaration must carry a header before this method is called.
        sbXML.Append(CargoXML.WriteCargo(objInNonPaymentUpdate.InNonPayment.Cargo, objInNonPaymentUpdate.InNonPayment.CargoTransportEquipments, strNamespace, objInNonPaymentUpdate.InNonPayment.Header.DeclarationType))
        ' Transport is written when either the in-transport or the out-transport output has content.
        If Len(TransportXML.WriteInTransport(objInNonPaymentUpdate.InNonPayment.Transports, strNamespace)) > 0 OrElse Len(TransportXML.WriteOutTransport(objInNonPaymentUpdate.InNonPayment.Transports, strNamespace)) > 0 Then
            ' The transport writers run again here with the same input, so their output must not
            ' change between calls. Because the test uses OrElse, the out-transport writer is not
            ' run during the test once in-transport already has content.
            sbXML.Append(TransportXML.WriteTransportHeader(strNamespace))
            sbXML.Append(TransportXML.WriteInTransport(objInNonPaymentUpdate.InNonPayment.Transports, strNamespace))
            sbXML.Append(TransportXML.WriteOutTransport(objInNonPaymentUpdate.InNonPayment.Transports, strNamespace))
            sbXML.Append(TransportXML.WriteTransportFooter(strNamespace))
        End If

        ' The party fragment is built once to measure it and again to append it. It is kept only
        ' when it is longer than 23 characters; output of 23 characters or fewer is left out
        ' entirely.
        If Len(PartyXML.WriteParty(objInNonPaymentUpdate.InNonPayment.Parties, objInNonPaymentUpdate.InNonPayment.Header, strNamespace)) > 23 Then sbXML.Append(PartyXML.WriteParty(objInNonPaymentUpdate.InNonPayment.Parties, objInNonPaymentUpdate.InNonPayment.Header, strNamespace))
        sbXML.Append(LicenceXML.WriteLicence(objInNonPaymentUpdate.InNonPayment.Licences, strNamespace))
        sbXML.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReference(objInNonPaymentUpdate.InNonPayment.SupportingDocRefs))
        sbXML.Append(InvoiceXML.WriteInvoice(objInNonPaymentUpdate.InNonPayment.Invoices, strNamespace))
        Dim strReleaseLocationCode As String = String.Empty
        Dim strReleaseLocationCategory As String = String.Empty
        ' When Cargo is Nothing, both values stay empty and are passed on that way. Trim turns a
        ' Nothing property into an empty string, so a missing value just fails its test. The
        ' category favours receipt: ReceiptLocationCategory overwrites ReleaseLocationCategory
        ' when both trim to TFC. The code favours release: with ReceiptLocationCode FP02 and
        ' ReleaseLocationCode FP01 the result is FP01. The untrimmed property value is stored.
        If Not objInNonPaymentUpdate.InNonPayment.Cargo Is Nothing Then
            If Trim(objInNonPaymentUpdate.InNonPayment.Cargo.ReleaseLocationCategory) = "TFC" Then
                strReleaseLocationCategory = objInNonPaymentUpdate.InNonPayment.Cargo.ReleaseLocationCategory
            End If
            If Trim(objInNonPaymentUpdate.InNonPayment.Cargo.ReceiptLocationCategory) = "TFC" Then
                strReleaseLocationCategory = objInNonPaymentUpdate.InNonPayment.Cargo.ReceiptLocationCategory
            End If
            If Trim(objInNonPaymentUpdate.InNonPayment.Cargo.ReceiptLocationCode).StartsWith("FP") Then
                strReleaseLocationCode = objInNonPaymentUpdate.InNonPayment.Cargo.ReceiptLocationCode
            End If
            If Trim(objInNonPaymentUpdate.InNonPayment.Cargo.ReleaseLocationCode).StartsWith("FP") Then
                strReleaseLocationCode = objInNonPaymentUpdate.InNonPayment.Cargo.ReleaseLocationCode
            End If
        End If
        sbXML.Append(ItemXML.WriteItem(objInNonPaymentUpdate.InNonPayment.Items, strNamespace, strReleaseLocationCode, strReleaseLocationCategory))
        ' The summary receives only the derived code, while the items above receive both the code
        ' and the category.
        sbXML.Append(SummaryXML.WriteSummary(objInNonPaymentUpdate.InNonPayment.Summary, strNamespace, strReleaseLocationCode))

        sbXML.Append("</" & strNamespace & ":Declaration>")
        sbXML.Append("</" & strNamespace & ":InNonPaymentUpdate>")
        Return sbXML.ToString
    End Function

    ''' <summary>
    ''' Cancellation overload: no declaration body is written, only the update fragment and the
    ''' cancellation fragment, which is built from the header and a single party.
    ''' </summary>
    Public Shared Function WriteInNonPaymentUpdate(ByVal objUpdate As TradEPermit.UC.Update, ByVal objHeader As TradEPermit.UC.Header, ByVal objParty As TradEPermit.UC.Party) As String
        Dim sbXML As New StringBuilder
        sbXML.Append("<inp:InNonPaymentUpdate>")
        sbXML.Append(UpdateXML.WriteUpdate(objUpdate))
        sbXML.Append(CancellationXML.WriteCancellation(objHeader, objParty))
        sbXML.Append("</inp:InNonPaymentUpdate>")
        Return sbXML.ToString
    End Function

    ''' <summary>
    ''' The report writers receive the same sections as the full overload, but the transport and
    ''' party fragments are appended unconditionally and no release location values are derived.
    ''' </summary>
    Public Shared Function WriteInNonPaymentUpdateReport(ByVal objInNonPaymentUpdate As TradEPermit.UC.InNonPaymentUpdate) As String
        Dim sbXML As New StringBuilder
        Dim strNamespace As String = "inp"
        sbXML.Append("<" & strNamespace & ":InNonPaymentUpdate>")
        sbXML.Append(UpdateXML.WriteUpdateReport(objInNonPaymentUpdate.InNonPaymentUpdate))
        sbXML.Append(HeaderXML.WriteHeaderReport(objInNonPaymentUpdate.InNonPayment.Header, objInNonPaymentUpdate.InNonPayment.HeaderRemarks, objInNonPaymentUpdate.InNonPayment.HeaderCustomsProcedureCodes))
        sbXML.Append(CargoXML.WriteCargoReport(objInNonPaymentUpdate.InNonPayment.Cargo, objInNonPaymentUpdate.InNonPayment.CargoTransportEquipments))
        sbXML.Append(TransportXML.WriteTransportReport(objInNonPaymentUpdate.InNonPayment.Transports))
        sbXML.Append(PartyXML.WritePartyReport(objInNonPaymentUpdate.InNonPayment.Parties, objInNonPaymentUpdate.InNonPayment.Header))
        sbXML.Append(LicenceXML.WriteLicenceReport(objInNonPaymentUpdate.InNonPayment.Licences))
        sbXML.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReferenceReport(objInNonPaymentUpdate.InNonPayment.SupportingDocRefs))
        sbXML.Append(InvoiceXML.WriteInvoiceReport(objInNonPaymentUpdate.InNonPayment.Invoices))
        sbXML.Append(ItemXML.WriteItemReport(objInNonPaymentUpdate.InNonPayment.Items))
        sbXML.Append(SummaryXML.WriteSummaryReport(objInNonPaymentUpdate.InNonPayment.Summary))
        sbXML.Append("</" & strNamespace & ":InNonPaymentUpdate>")
        Return sbXML.ToString
    End Function


    ''' <summary>
    ''' Report form of the cancellation overload, using the report writers for both the update and
    ''' the cancellation fragments.
    ''' </summary>
    Public Shared Function WriteInNonPaymentUpdateReport(ByVal objUpdate As TradEPermit.UC.Update, ByVal objHeader As TradEPermit.UC.Header, ByVal objParty As TradEPermit.UC.Party) As String
        Dim sbXML As New StringBuilder
        sbXML.Append("<inp:InNonPaymentUpdate>")
        sbXML.Append(UpdateXML.WriteUpdateReport(objUpdate))
        sbXML.Append(CancellationXML.WriteCancellationReport(objHeader, objParty))
        sbXML.Append("</inp:InNonPaymentUpdate>")
        Return sbXML.ToString
    End Function

End Class
