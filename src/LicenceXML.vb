' Renders a licence collection as XML fragment strings by plain string building. WriteLicence
' emits one Licence element per licence that has an ID, or nothing for the "coo" code.
' WriteLicenceReport emits a single Licences element whose numbered ReferenceID slots are padded
' to at least five. Both escape the five XML special characters by hand, trim after escaping, and
' share no state.
Imports System.Text
Imports TradEPermit.UC

Public Class LicenceXML
    Public Shared Function WriteLicence(objLicences As TradEPermit.UC.Licences, strCode As String) As String
        ' strCode must not be Nothing, since ToLower is called on it; lowercasing makes the check
        ' case-insensitive, so "IPT" is accepted.
        strCode = strCode.ToLower()
        If strCode <> "ipt" And strCode <> "inp" And strCode <> "out" And strCode <> "tnp" And strCode <> "coo" Then
            Throw New Exception("strCode should be in ipt, inp, out, tnp, coo")
        End If


        Dim objStringBuilder As New StringBuilder
        Dim strTemp As String
        Dim objLicence As Licence

        ' "coo" passes validation but skips the loop, so the result is an empty string.
        If strCode <> "coo" Then
            For Each objLicence In objLicences
                ' Len returns 0 for Nothing, so licences without an ID are skipped; an ID of only
                ' spaces passes this test and, after the Trim below, yields an empty ReferenceID.
                If Len(objLicence.IDNumber) > 0 Then
                    objStringBuilder.Append("<cac:Licence>")
                    ' The ampersand is replaced first so the entities added by later replacements
                    ' are not escaped again; "A&<B" becomes "A&amp;&lt;B".
                    strTemp = objLicence.IDNumber.Replace("&", "&amp;")
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    strTemp = strTemp.Trim
                    objStringBuilder.Append("<cbc:ReferenceID>" + strTemp + "</cbc:ReferenceID>")
                    objStringBuilder.Append("</cac:Licence>")
                End If
            Next
        End If
        
        Return objStringBuilder.ToString()
    End Function

    Public Shared Function WriteLicenceReport(objLicences As Licences) As String
        Dim objStringBuilder As New StringBuilder
        Dim i As Integer
        Dim intCount As Integer
        Dim strTemp As String
        Dim objLicence As Licence
        Dim counter As Integer
        i = 0
        If objLicences.Count <> 0 Then
            objStringBuilder.Append("<cac:Licences>")
            For Each objLicence In objLicences
                ' Unlike WriteLicence, IDs are tested after trimming, so whitespace-only IDs are
                ' skipped and take no number.
                If Len(Trim(objLicence.IDNumber)) > 0 Then
                    counter = counter + 1
                    strTemp = objLicence.IDNumber.Replace("&", "&amp;")
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")

                    objStringBuilder.Append("<cbc:ReferenceID" & counter & ">" & Trim(strTemp) & "</cbc:ReferenceID" & counter & ">")
                End If
            Next

            ' Pads to five slots: with counter 2 the loop runs for 2, 3 and 4, adding empty
            ' ReferenceID3 to ReferenceID5; with five or more licences it runs zero times.
            For intCount = counter To 4
                counter = counter + 1
                objStringBuilder.Append("<cbc:ReferenceID" & counter & "></cbc:ReferenceID" & counter & ">")
            Next
            objStringBuilder.Append("</cac:Licences>")
        Else

            objStringBuilder.Append("<cac:Licences>")
            ' counter is still 0 here, so five empty slots, ReferenceID1 to ReferenceID5, are
            ' written.
            For intCount = counter To 4
                counter = counter + 1
                objStringBuilder.Append("<cbc:ReferenceID" & counter & "></cbc:ReferenceID" & counter & ">")
            Next
            objStringBuilder.Append("</cac:Licences>")
        End If
        Return objStringBuilder.ToString()
    End Function

End Class
