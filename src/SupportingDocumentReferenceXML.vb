' Writes supporting-document references as XML text, one SupportingDocumentReference element per
' entry, for the submission and report forms of a declaration. The submission writer skips entries
' with neither an ID nor a file name and strips any directory from the file name. The report
' writer writes every entry, keeps the file name as given, and adds one empty placeholder element
' when the collection is empty. Neither method keeps state between calls.
Imports TradEPermit.UC
Imports System.Text
Imports System.IO
Imports System.Security

Public Class SupportingDocumentReferenceXML

    Public Shared Function WriteSupportingDocumentReference(ByVal objSupportingDocRefs As SupportingDocRefs) As String
        Dim strBuilder As New StringBuilder
        Dim strFileName As String
        Dim intIndex As Integer

        intIndex = 0
        If intIndex < 10 Then
            ' An empty collection yields an empty string, so the caller appends nothing.
            If objSupportingDocRefs.Count > 0 Then
                For Each objSupportingDocRef As SupportingDocRef In objSupportingDocRefs
                    ' Len treats Nothing as length 0, so an entry whose ID and file name are both
                    ' Nothing or empty adds no element.
                    If Len(objSupportingDocRef.DocumentID) > 0 Or Len(objSupportingDocRef.FileName) > 0 Then
                        strBuilder.Append("<cac:SupportingDocumentReference>")
                        If Len(objSupportingDocRef.DocumentID) > 0 Then
                            ' Either child may be absent, so an entry with only a file name gives
                            ' a reference element without a DocumentID.
                            strBuilder.Append("<cbc:DocumentID>" & SecurityElement.Escape(objSupportingDocRef.DocumentID) & "</cbc:DocumentID>")
                        End If
                        If Len(objSupportingDocRef.FileName) > 0 Then
                            ' Ampersand is escaped first so the entities added by the later
                            ' replacements are not escaped again; for example "a<b&c.pdf" becomes
                            ' "a&lt;b&amp;c.pdf".
                            strFileName = objSupportingDocRef.FileName.Replace("&", "&amp;")
                            strFileName = strFileName.Replace(Chr(34), "&quot;")
                            strFileName = strFileName.Replace("'", "&apos;")
                            strFileName = strFileName.Replace("<", "&lt;")
                            strFileName = strFileName.Replace(">", "&gt;")
                            ' Runs after escaping, so the quote and angle brackets that
                            ' Path.GetFileName rejects as invalid path characters are already
                            ' entities; any directory part is dropped, "C:\docs\a&b.pdf" giving
                            ' "a&amp;b.pdf".
                            strFileName = Path.GetFileName(strFileName)
                            ' The element name is Filename here but FileName in the report writer.
                            strBuilder.Append("<cbc:Filename>" & strFileName & "</cbc:Filename>")
                        End If
                        strBuilder.Append("</cac:SupportingDocumentReference>")
                    End If
                Next
            End If
            intIndex = intIndex + 1
        End If
        intIndex = 0
        Return strBuilder.ToString
    End Function
    Public Shared Function WriteSupportingDocumentReferenceReport(ByVal objSupportingDocRefs As SupportingDocRefs) As String
        Dim strBuilder As New StringBuilder
        Dim strFileName As String
        Dim intIndex As Integer

        intIndex = 0
        If intIndex < 10 Then
            ' Every entry gets an element even when its fields are empty. Its FileName must not be
            ' Nothing, because Trim is called on it. DocumentID may be Nothing, since
            ' SecurityElement.Escape then returns Nothing, which concatenates as empty.
            For Each objSupportingDocRef As SupportingDocRef In objSupportingDocRefs
                strBuilder.Append("<cac:SupportingDocumentReference>")
                strBuilder.Append("<cbc:DocumentID>" & SecurityElement.Escape(objSupportingDocRef.DocumentID) & "</cbc:DocumentID>")

                ' There is no Path.GetFileName here, so a report keeps the full path, escaped and
                ' untrimmed, whenever it has non-blank text. A blank or whitespace-only name falls
                ' to the empty element below.
                If Len(objSupportingDocRef.FileName.Trim) > 0 Then
                    strFileName = objSupportingDocRef.FileName.Replace("&", "&amp;")
                    strFileName = strFileName.Replace(Chr(34), "&quot;")
                    strFileName = strFileName.Replace("'", "&apos;")
                    strFileName = strFileName.Replace("<", "&lt;")
                    strFileName = strFileName.Replace(">", "&gt;")
                    strBuilder.Append("<cbc:FileName>" & strFileName & "</cbc:FileName>")
                End If
                If Len(objSupportingDocRef.FileName.Trim) = 0 Then
                    strBuilder.Append("<cbc:FileName></cbc:FileName>")
                End If
                strBuilder.Append("</cac:SupportingDocumentReference>")
            Next
            intIndex = intIndex + 1
        End If
        intIndex = 0

        ' Keeps the report shape fixed: with no entries, one reference with an empty DocumentID
        ' and FileName is still written.
        If objSupportingDocRefs.Count < 1 Then
            strBuilder.Append("<cac:SupportingDocumentReference>")
            strBuilder.Append("<cbc:DocumentID></cbc:DocumentID>")
            strBuilder.Append("<cbc:FileName></cbc:FileName>")
            strBuilder.Append("</cac:SupportingDocumentReference>")
        End If

        Return strBuilder.ToString
    End Function

End Class
