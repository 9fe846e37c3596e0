' Builds the certificate-of-origin XML as a string in two forms: a message form that passes the
' "coo" prefix code to every section writer, and a report form built from the Report variants of
' the same writers. Both wrap the same sequence of sections in a coo:CertificateOfOrigin root:
' header, certificate, transport, parties, supporting document references, items and summary. Each
' writer returns text, which is appended in that order. The message form leaves out the transport
' and party sections when their writers produce too little; the report form appends every section
' without checks.
Imports TradEPermit.UC
Imports System.Data.SqlClient
Imports System.Text

Public Class CertificateOfOriginXML

    Public Shared Function WriteCertificateOfOrigin(ByVal objCertificateOfOrigin As CertificateOfOrigin) As String
        Dim Output As New System.Text.StringBuilder
        Dim strCode As String
        strCode = "coo"

        Output.Append("<coo:CertificateOfOrigin>")

        'Write Header
        Output.Append(HeaderXML.WriteHeader01(objCertificateOfOrigin.Header, objCertificateOfOrigin.HeaderRemarks, strCode))

        'Write Certificate
        Output.Append(CertificateXML.WriteCertificate(objCertificateOfOrigin.Certificate, strCode))

        'Write Transport Header
        If Len(TransportXML.WriteInTransport(objCertificateOfOrigin.Transports, strCode)) > 0 Or Len(TransportXML.WriteOutTransport(objCertificateOfOrigin.Transports, strCode)) > 0 Then
            ' Reached when either the inbound or the outbound transport writer returned text. VB's
            ' Or evaluates both calls, and each is called again below, so the transport writers
            ' run twice. The header and footer wrap both lists, so when there are no transports at
            ' all, no empty wrapper is written.
            Output.Append(TransportXML.WriteTransportHeader(strCode))
            Output.Append(TransportXML.WriteInTransport(objCertificateOfOrigin.Transports, strCode))
            Output.Append(TransportXML.WriteOutTransport(objCertificateOfOrigin.Transports, strCode))
            Output.Append(TransportXML.WriteTransportFooter(strCode))
        End If

        'Write Parties
        If Len(PartyXML.WriteParty(objCertificateOfOrigin.Parties, objCertificateOfOrigin.Header, strCode)) > 23 Then
            ' Appended only when the party writer's output is longer than 23 characters; shorter
            ' output is dropped entirely. The writer is called once for the length test and again
            ' here.
            Output.Append(PartyXML.WriteParty(objCertificateOfOrigin.Parties, objCertificateOfOrigin.Header, strCode))
        End If

        Output.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReference(objCertificateOfOrigin.SupportingDocRefs))

        ' Items and summary are always appended, after the supporting document references, with
        ' the two empty strings passed through as given.
        Output.Append(ItemXML.WriteItem(objCertificateOfOrigin.Items, strCode, "", ""))
        Output.Append(SummaryXML.WriteSummary(objCertificateOfOrigin.Summary, strCode, "", ""))

        Output.Append("</coo:CertificateOfOrigin>")
        Return Output.ToString
    End Function
    ''' <summary>
    ''' Keeps the same section order as WriteCertificateOfOrigin, but the Report writers take no
    ''' prefix code. No section is checked for emptiness, so whatever each writer returns is
    ''' appended.
    ''' </summary>
    Public Shared Function WriteCertificateOfOriginReport(ByVal objCertificateOfOrigin As CertificateOfOrigin) As String
        Dim Output As New System.Text.StringBuilder
        Dim strCode As String
        strCode = "coo"

        Output.Append("<coo:CertificateOfOrigin>")

        'Write Header
        Output.Append(HeaderXML.WriteHeaderReport01(objCertificateOfOrigin.Header, objCertificateOfOrigin.HeaderRemarks))

        'Write Certificate
        Output.Append(CertificateXML.WriteCertificateReport(objCertificateOfOrigin.Certificate))

        'Write Transports
        Output.Append(TransportXML.WriteTransportReport(objCertificateOfOrigin.Transports))

        'Write Parties
        Output.Append(PartyXML.WritePartyReport(objCertificateOfOrigin.Parties, objCertificateOfOrigin.Header))

        Output.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReferenceReport(objCertificateOfOrigin.SupportingDocRefs))

        Output.Append(ItemXML.WriteItemReport(objCertificateOfOrigin.Items, Nothing))
        Output.Append(SummaryXML.WriteSummaryReport(objCertificateOfOrigin.Summary))

        Output.Append("</coo:CertificateOfOrigin>")

        Return Output.ToString
    End Function

End Class
