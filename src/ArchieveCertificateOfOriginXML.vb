' Assembles the certificate-of-origin archive XML by joining the output of the section writers in
' a fixed order, passing the prefix "coo" to every writer that takes one. The transport section is
' bracketed by its header and footer calls, with the In writer before the Out writer. The returned
' string is exactly these pieces, with nothing added between them.
Imports TradEPermit.UC
Imports System.Text

Public Class ArchieveCertificateOfOriginXML
    Public Shared Function WriteArchieveCertificateOfOrigin(ByVal objCertificateOfOrigin As CertificateOfOrigin) As String
        Dim sb As New StringBuilder
        Dim PrefixUsedStr As String = "coo"
        sb.Append(HeaderXML.WriteHeader01(objCertificateOfOrigin.Header, objCertificateOfOrigin.HeaderRemarks, PrefixUsedStr))
        sb.Append(CertificateXML.WriteCertificate(objCertificateOfOrigin.Certificate, PrefixUsedStr))
        sb.Append(TransportXML.WriteTransportHeader(PrefixUsedStr))
        sb.Append(TransportXML.WriteArchiveInTransport(objCertificateOfOrigin.Transports, PrefixUsedStr))
        sb.Append(TransportXML.WriteArchiveOutTransport(objCertificateOfOrigin.Transports, PrefixUsedStr))
        sb.Append(TransportXML.WriteTransportFooter(PrefixUsedStr))
        sb.Append(PartyXML.WriteParty(objCertificateOfOrigin.Parties, objCertificateOfOrigin.Header, PrefixUsedStr))
        sb.Append(SupportingDocumentReferenceXML.WriteSupportingDocumentReference(objCertificateOfOrigin.SupportingDocRefs))
        sb.Append(ItemXML.WriteItem(objCertificateOfOrigin.Items, PrefixUsedStr, "", ""))
        sb.Append(SummaryXML.WriteSummary(objCertificateOfOrigin.Summary, PrefixUsedStr, "", ""))
        Return sb.ToString
    End Function
End Class
