' Turns a Certificate and its detail lists into XML fragment strings. WriteCertificate produces
' the message form: it is gated by a prefix code that must be one of five values and emits a block
' only for out and coo. WriteCertificateReport produces a report form that writes every field,
' adds looked-up certificate type descriptions and pads transport details to five numbered slots.
' WriteCertificateXMLReport loads an approval record and emits its certificate number. Text values
' mostly pass through the same five-step entity replacement before insertion.
Imports TradEPermit.UC
Imports System.Data.SqlClient
Imports System.Text
Imports CalnoRix.Utilities

Public Class CertificateXML
    ''' <summary>
    ''' Returns an empty string when the code is not out or coo, or when none of the five top-level
    ''' fields is set; the detail lists alone never cause a block. The code is lowercased first, so
    ''' "COO" is accepted, and any code outside the five throws before anything is written.
    ''' </summary>
    Public Shared Function WriteCertificate(ByVal objCertificate As Certificate, ByVal strCode As String) As String
        strCode = strCode.ToLower
        If strCode <> "ipt" And strCode <> "inp" And strCode <> "out" And strCode <> "tnp" And strCode <> "coo" Then
            Throw New Exception("strCode should be in ipt, inp, out, tnp, coo")
        End If
        Dim iCount As Integer
        iCount = 0

        Dim Output As New StringBuilder
        Dim strEnter As String

        'write Certificate Details
        If (strCode <> "inp" And strCode <> "ipt" And strCode <> "tnp") AndAlso (Len(objCertificate.ApplicationProductType) > 0 Or objCertificate.EntryYear > 0 Or _
           Len(objCertificate.GSPDonorCountry) > 0 Or objCertificate.PreferenceContentPercent > 0 _
           Or Len(objCertificate.CurrencyCode) > 0) Then

            Output.Append("<" & strCode & ":Certificate>")

            If Len(objCertificate.ApplicationProductType) > 0 Then
                ' The ampersand is replaced first. Otherwise entities made by the later
                ' replacements would be escaped again, e.g. "A<B" would become "A&amp;lt;B"
                ' instead of "A&lt;B".
                strEnter = objCertificate.ApplicationProductType.Replace("&", "&amp;")
                strEnter = strEnter.Replace("""", "&quot;")
                strEnter = strEnter.Replace("'", "&apos;")
                strEnter = strEnter.Replace("<", "&lt;")
                strEnter = strEnter.Replace(">", "&gt;")
                Output.Append("<cbc:ApplicationProductType>" & strEnter & "</cbc:ApplicationProductType>")
            End If
            ' A zero or negative numeric field counts as absent and produces no element, here and
            ' for the other numeric fields below.
            If objCertificate.EntryYear > 0 Then Output.Append("<cbc:EntryYear>" & objCertificate.EntryYear & "</cbc:EntryYear>")
            If Len(objCertificate.GSPDonorCountry) > 0 Then
                strEnter = objCertificate.GSPDonorCountry.Replace("&", "&amp;")
                strEnter = strEnter.Replace("""", "&quot;")
                strEnter = strEnter.Replace("'", "&apos;")
                strEnter = strEnter.Replace("<", "&lt;")
                strEnter = strEnter.Replace(">", "&gt;")
                ' Only this field is trimmed, after escaping; leading or trailing spaces in the
                ' other fields are kept.
                strEnter = strEnter.Trim
                Output.Append("<cbc:GSPDonorCountry>" & strEnter & "</cbc:GSPDonorCountry>")
            End If

            'To Check whether need to write CertificateDetails
            For Each objCertificateDetails As CertificateDetails In objCertificate.CertificateDetails
                ' Only the first two detail entries are examined, and the counter advances for
                ' each examined entry whether or not it is written. The condition requires a
                ' non-empty CertificateType, so the Or part adds nothing. With three entries where
                ' the first has no type, the first is skipped but counted, the second is written
                ' and the third is never looked at.
                If iCount < 2 Then
                    If (objCertificateDetails.SequenceNumber > 0 Or Len(objCertificateDetails.CertificateType) > 0 Or objCertificateDetails.CopiesNumeric > 0) AndAlso Len(objCertificateDetails.CertificateType) > 0 Then

                        Output.Append("<cac:CertificateDetail>")
                        If objCertificateDetails.SequenceNumber > 0 Then Output.Append("<cbc:SequenceNumeric>" & objCertificateDetails.SequenceNumber & "</cbc:SequenceNumeric>")
                        If Len(objCertificateDetails.CertificateType) > 0 Then
                            strEnter = objCertificateDetails.CertificateType.Replace("&", "&amp;")
                            strEnter = strEnter.Replace("""", "&quot;")
                            strEnter = strEnter.Replace("'", "&apos;")
                            strEnter = strEnter.Replace("<", "&lt;")
                            strEnter = strEnter.Replace(">", "&gt;")
                            Output.Append("<cbc:CertificateType>" & strEnter & "</cbc:CertificateType>")
                        End If
                        If objCertificateDetails.CopiesNumeric > 0 Then Output.Append("<cbc:CopiesNumeric>" & objCertificateDetails.CopiesNumeric & "</cbc:CopiesNumeric>")
                        Output.Append("</cac:CertificateDetail>")
                    End If

                    iCount = iCount + 1
                End If
            Next
            ' Reset so the ADD and TRA loops below each keep their own count of five.
            iCount = 0

            If objCertificate.PreferenceContentPercent > 0 Then Output.Append("<cbc:PreferenceContentPercent>" & objCertificate.PreferenceContentPercent & "</cbc:PreferenceContentPercent>")
            If Len(objCertificate.CurrencyCode) > 0 Then
                strEnter = objCertificate.CurrencyCode.Replace("&", "&amp;")
                strEnter = strEnter.Replace("""", "&quot;")
                strEnter = strEnter.Replace("'", "&apos;")
                strEnter = strEnter.Replace("<", "&lt;")
                strEnter = strEnter.Replace(">", "&gt;")
                Output.Append("<cbc:CurrencyCode>" & strEnter & "</cbc:CurrencyCode>")
            End If

            For Each objCertificateDetailsOthers As CertificateDetailsOthers In objCertificate.CertificateDetailsOthers
                ' At most five ADD entries are considered. An ADD entry with an empty DetailsItem
                ' writes nothing but still uses one of the five, while entries of other types are
                ' neither written nor counted.
                If objCertificateDetailsOthers.DetailsType = "ADD" AndAlso iCount < 5 Then
                    If Len(objCertificateDetailsOthers.DetailsItem) > 0 Then
                        strEnter = objCertificateDetailsOthers.DetailsItem.Replace("&", "&amp;")
                        strEnter = strEnter.Replace("""", "&quot;")
                        strEnter = strEnter.Replace("'", "&apos;")
                        strEnter = strEnter.Replace("<", "&lt;")
                        strEnter = strEnter.Replace(">", "&gt;")
                        Output.Append("<cbc:AdditionalCertificateDetails>" & strEnter & "</cbc:AdditionalCertificateDetails>")
                    End If

                    iCount = iCount + 1
                End If
            Next
            iCount = 0

            For Each objCertificateDetailsOthers As CertificateDetailsOthers In objCertificate.CertificateDetailsOthers
                ' Same rule as the ADD loop, for TRA entries. They are written as TransportDetails
                ' after every AdditionalCertificateDetails, since element order follows append
                ' order.
                If objCertificateDetailsOthers.DetailsType = "TRA" AndAlso iCount < 5 Then
                    If Len(objCertificateDetailsOthers.DetailsItem) > 0 Then
                        strEnter = objCertificateDetailsOthers.DetailsItem.Replace("&", "&amp;")
                        strEnter = strEnter.Replace("""", "&quot;")
                        strEnter = strEnter.Replace("'", "&apos;")
                        strEnter = strEnter.Replace("<", "&lt;")
                        strEnter = strEnter.Replace(">", "&gt;")
                        Output.Append("<cbc:TransportDetails>" & strEnter & "</cbc:TransportDetails>")
                    End If

                    iCount = iCount + 1
                End If
            Next
            iCount = 0
            ' The closing tag uses the caller's prefix to match the opening tag, while the
            ' children use cbc and cac.
            Output.Append("</" & strCode & ":Certificate>")
        End If
        Return Output.ToString

    End Function
    ''' <summary>
    ''' Writes every element even when it is empty or zero, so an EntryYear of 0 appears as 0. The
    ''' detail filter is looser than in WriteCertificate: any one of sequence, type or copies is
    ''' enough. Placeholder elements keep the structure present when the lists are empty.
    ''' </summary>
    Public Shared Function WriteCertificateReport(ByVal objCertificate As Certificate) As String
        Dim iCount As Integer
        iCount = 0
        Dim iCount_Transport As Integer = 0
        Dim Output As New StringBuilder
        Dim i As Integer
        i = 0
        Dim objUtil As New CalnoRixData
        Dim strDesc As String
        Output.Append("<Certificate>")
        Dim strEnter As String = objCertificate.ApplicationProductType.Replace("&", "&amp;")
        strEnter = strEnter.Replace("""", "&quot;")
        strEnter = strEnter.Replace("'", "&apos;")
        strEnter = strEnter.Replace("<", "&lt;")
        strEnter = strEnter.Replace(">", "&gt;")
        Output.Append("<cbc:ApplicationProductType>" & strEnter & "</cbc:ApplicationProductType>")
        Output.Append("<cbc:EntryYear>" & objCertificate.EntryYear & "</cbc:EntryYear>")
        strEnter = objCertificate.GSPDonorCountry.Replace("&", "&amp;")
        strEnter = strEnter.Replace("""", "&quot;")
        strEnter = strEnter.Replace("'", "&apos;")
        strEnter = strEnter.Replace("<", "&lt;")
        strEnter = strEnter.Replace(">", "&gt;")
        Output.Append("<cbc:GSPDonorCountry>" & strEnter & "</cbc:GSPDonorCountry>")
        For Each objCertificateDetails As CertificateDetails In objCertificate.CertificateDetails
            If iCount < 2 Then
                If objCertificateDetails.SequenceNumber > 0 Or Len(objCertificateDetails.CertificateType) > 0 Or objCertificateDetails.CopiesNumeric > 0 Then
                    Output.Append("<cac:CertificateDetails>")
                    Output.Append("<cbc:SequenceNumberic>" & objCertificateDetails.SequenceNumber & "</cbc:SequenceNumberic>")
                    strEnter = objCertificateDetails.CertificateType.Replace("&", "&amp;")
                    strEnter = strEnter.Replace("""", "&quot;")
                    strEnter = strEnter.Replace("'", "&apos;")
                    strEnter = strEnter.Replace("<", "&lt;")
                    strEnter = strEnter.Replace(">", "&gt;")
                    Output.Append("<cbc:CertificateType>" & strEnter & "</cbc:CertificateType>")
                    ' The already-escaped type code is looked up in COOCertificateType.xml, under
                    ' the directory CalnoRixRegReader.getXMLDirectory returns. Only the text after
                    ' the first pipe is kept and trimmed, so "X| Y" becomes "Y". With no pipe,
                    ' IndexOf gives -1 and Substring(0) keeps the whole result. The description is
                    ' then escaped again.
                    strDesc = objUtil.GetDescription(strEnter, CalnoRixRegReader.getXMLDirectory() & "COOCertificateType.xml", Nothing, 1)
                    strDesc = Trim(strDesc.Substring(strDesc.IndexOf("|") + 1))
                    strEnter = strDesc.Replace("&", "&amp;")
                    strEnter = strEnter.Replace("""", "&quot;")
                    strEnter = strEnter.Replace("'", "&apos;")
                    strEnter = strEnter.Replace("<", "&lt;")
                    strEnter = strEnter.Replace(">", "&gt;")
                    Output.Append("<cbc:CertificateTypeDescription>" & strEnter & "</cbc:CertificateTypeDescription>")
                    Output.Append("<cbc:CopiesNumeric>" & objCertificateDetails.CopiesNumeric & "</cbc:CopiesNumeric>")
                    Output.Append("</cac:CertificateDetails>")
                End If
                iCount = iCount + 1
            End If
        Next
        iCount = 0
        ' Written only when the list is empty. If entries exist but none pass the filter above, no
        ' CertificateDetails element appears at all.
        If objCertificate.CertificateDetails.Count < 1 Then
            Output.Append("<cac:CertificateDetails>")
            Output.Append("<cbc:SequenceNumberic></cbc:SequenceNumberic>")
            Output.Append("<cbc:CertificateType></cbc:CertificateType>")
            Output.Append("<cbc:CertificateTypeDescription></cbc:CertificateTypeDescription>")
            Output.Append("<cbc:CopiesNumeric></cbc:CopiesNumeric>")
            Output.Append("</cac:CertificateDetails>")
        End If
        Output.Append("<cbc:PreferenceContentPercent>" & objCertificate.PreferenceContentPercent & "</cbc:PreferenceContentPercent>")
        Output.Append("<cbc:CurrencyCode>" & objCertificate.CurrencyCode & "</cbc:CurrencyCode>")
        For Each objCertificateDetailsOthers As CertificateDetailsOthers In objCertificate.CertificateDetailsOthers
            ' Up to five ADD entries, counting only ADD entries. Unlike the message form, an empty
            ' item is still written as an empty element.
            If objCertificateDetailsOthers.DetailsType = "ADD" AndAlso iCount < 5 Then
                strEnter = objCertificateDetailsOthers.DetailsItem.Replace("&", "&amp;")
                strEnter = strEnter.Replace("""", "&quot;")
                strEnter = strEnter.Replace("'", "&apos;")
                strEnter = strEnter.Replace("<", "&lt;")
                strEnter = strEnter.Replace(">", "&gt;")
                Output.Append("<cbc:AdditionalCertificateDetails>" & strEnter & "</cbc:AdditionalCertificateDetails>")
                iCount = iCount + 1
            End If
        Next
        iCount = 0
        ' When any other-details entries exist, TRA items are written twice: first as plain
        ' TransportDetails elements with no limit, then inside AdditionalTransportDetails as
        ' numbered elements. If the list has entries but none of them is TRA, the first pass
        ' writes nothing and the padding writes five empty numbered slots.
        If objCertificate.CertificateDetailsOthers.Count > 0 Then
            For Each objCertificateDetailsOthers As CertificateDetailsOthers In objCertificate.CertificateDetailsOthers
                If objCertificateDetailsOthers.DetailsType = "TRA" Then
                    strEnter = objCertificateDetailsOthers.DetailsItem.Replace("&", "&amp;")
                    strEnter = strEnter.Replace("""", "&quot;")
                    strEnter = strEnter.Replace("'", "&apos;")
                    strEnter = strEnter.Replace("<", "&lt;")
                    strEnter = strEnter.Replace(">", "&gt;")
                    Output.Append("<cbc:TransportDetails>" & strEnter & "</cbc:TransportDetails>")
                    iCount_Transport += 1
                End If
            Next
            ' Reset so the second pass counts TRA entries afresh; that count decides how many
            ' empty slots are padded.
            iCount_Transport = 0
            Output.Append("<cbc:AdditionalTransportDetails>")
            For Each objCertificateDetailsOthers As CertificateDetailsOthers In objCertificate.CertificateDetailsOthers
                If objCertificateDetailsOthers.DetailsType = "TRA" Then
                    strEnter = objCertificateDetailsOthers.DetailsItem.Replace("&", "&amp;")
                    strEnter = strEnter.Replace("""", "&quot;")
                    strEnter = strEnter.Replace("'", "&apos;")
                    strEnter = strEnter.Replace("<", "&lt;")
                    strEnter = strEnter.Replace(">", "&gt;")
                    ' The numbered name comes from the entry's SequenceNumber, not its position,
                    ' so entries numbered 2 and 4 produce TransportDetails2 and TransportDetails4.
                    Output.Append("<cbc:TransportDetails" & objCertificateDetailsOthers.SequenceNumber & ">" & strEnter & "</cbc:TransportDetails" & objCertificateDetailsOthers.SequenceNumber & ">")
                    iCount_Transport += 1
                End If
            Next
            i = 0
            ' Pads to five slots, numbering the padding after the TRA count. With two TRA entries
            ' the loop runs for 2, 3 and 4, appending empty TransportDetails3, 4 and 5; with five
            ' or more it does not run. The padding numbers line up with the real ones only when
            ' the sequence numbers run from 1 to the count.
            For i = iCount_Transport To 4
                iCount_Transport = iCount_Transport + 1
                Output.Append("<cbc:TransportDetails" & iCount_Transport & "></cbc:TransportDetails" & iCount_Transport & ">")
            Next
            Output.Append("</cbc:AdditionalTransportDetails>")
        Else
            ' With no other-details entries at all, one empty AdditionalCertificateDetails, one
            ' empty TransportDetails and five empty numbered slots are written.
            Output.Append("<cbc:AdditionalCertificateDetails></cbc:AdditionalCertificateDetails>")
            Output.Append("<cbc:TransportDetails></cbc:TransportDetails>")
            Output.Append("<cbc:AdditionalTransportDetails>")
            For i = 1 To 5
                Output.Append("<cbc:TransportDetails" & i & "></cbc:TransportDetails" & i & ">")
            Next
            Output.Append("</cbc:AdditionalTransportDetails>")
        End If
        Output.Append("</Certificate>")
        Return Output.ToString
    End Function

    ''' <summary>
    ''' Loads the approval record for the header's JobNumber, CRNumber and UserID and reports its
    ''' certificate number. A number of Nothing gives an empty CertificateNumber element, while an
    ''' empty string gives no element at all.
    ''' </summary>
    Public Shared Function WriteCertificateXMLReport(ByVal objHeader As Header) As String
        Dim Output As New StringBuilder
        Dim objCheck As New CertificateOfOriginApproval
        objCheck.LoadRecord(objHeader.JobNumber, objHeader.CRNumber, objHeader.UserID)
        If objCheck.Header.CertificateNumber IsNot Nothing Then
            If objCheck.Header.CertificateNumber.Length > 0 Then
                Output.Append("<cac:CertificateOtherDetails>")
                Output.Append("<cbc:CertificateNumber>" & objCheck.Header.CertificateNumber & "</cbc:CertificateNumber>")
                Output.Append("</cac:CertificateOtherDetails>")
            End If
        Else
            Output.Append("<cac:CertificateOtherDetails>")
            Output.Append("<cbc:CertificateNumber></cbc:CertificateNumber>")
            Output.Append("</cac:CertificateOtherDetails>")
        End If
        Return Output.ToString
    End Function


End Class
