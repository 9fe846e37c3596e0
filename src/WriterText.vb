Imports CalnoRix.Utilities

''' <summary>
''' The small text pieces the transport, invoice and item writers share: escaping of the five XML
''' characters as their sibling writers do it, and elements written only when they hold a value.
''' </summary>
Friend NotInheritable Class WriterText

    ''' <summary>
    ''' Checks the declaration's prefix like the sibling writers: ipt, inp, out, tnp or coo in any
    ''' letter case, returned lowercased; any other value throws.
    ''' </summary>
    Friend Shared Function CheckCode(ByVal strCode As String) As String
        strCode = strCode.ToLower
        If strCode <> "ipt" And strCode <> "inp" And strCode <> "out" And strCode <> "tnp" And strCode <> "coo" Then
            Throw New Exception("strCode should be in ipt, inp, out, tnp, coo")
        End If
        Return strCode
    End Function

    ''' <summary>
    ''' The trimmed text with the ampersand escaped first, then quote, apostrophe and angle brackets,
    ''' as in the sibling writers. Nothing gives "".
    ''' </summary>
    Friend Shared Function Escape(ByVal strText As String) As String
        If strText Is Nothing Then Return ""
        Dim strTemp As String = strText.Replace("&", "&amp;")
        strTemp = strTemp.Replace("""", "&quot;")
        strTemp = strTemp.Replace("'", "&apos;")
        strTemp = strTemp.Replace("<", "&lt;")
        strTemp = strTemp.Replace(">", "&gt;")
        Return strTemp.Trim
    End Function

    ''' <summary>
    ''' The element holding the escaped text, or "" when the text is blank.
    ''' </summary>
    Friend Shared Function Element(ByVal strName As String, ByVal strText As String) As String
        If Len(Trim(strText)) = 0 Then Return ""
        Return "<" & strName & ">" & Escape(strText) & "</" & strName & ">"
    End Function

    ''' <summary>
    ''' The element holding an already formatted value, with an optional attribute (name and value,
    ''' always written, since the readers read the first attribute without checking that it
    ''' exists), or "" when the number is not positive.
    ''' </summary>
    Friend Shared Function NumberElement(ByVal strName As String, ByVal dblValue As Double, ByVal strFormat As String, Optional ByVal strAttribute As String = "", Optional ByVal strAttributeValue As String = "") As String
        If dblValue <= 0 Then Return ""
        Dim strOpen As String = strName
        If strAttribute <> "" Then strOpen = strName & " " & strAttribute & "=""" & Escape(strAttributeValue) & """"
        Return "<" & strOpen & ">" & Format(dblValue, strFormat) & "</" & strName & ">"
    End Function

    ''' <summary>
    ''' The element holding a date as yyyyMMdd, the layout the readers take apart by position, or
    ''' "" for CalnoRixConstant.MinDate (no date).
    ''' </summary>
    Friend Shared Function DateElement(ByVal strName As String, ByVal dteValue As Date) As String
        If dteValue = CalnoRixConstant.MinDate Then Return ""
        Return "<" & strName & ">" & Format(dteValue, "yyyyMMdd") & "</" & strName & ">"
    End Function

    ''' <summary>
    ''' The block around the given content, or "" when the content is empty.
    ''' </summary>
    Friend Shared Function Wrap(ByVal strName As String, ByVal strContent As String) As String
        If strContent = "" Then Return ""
        Return "<" & strName & ">" & strContent & "</" & strName & ">"
    End Function

    ''' <summary>
    ''' Report form: the element is always written, escaped text or empty.
    ''' </summary>
    Friend Shared Function ReportElement(ByVal strName As String, ByVal objValue As Object) As String
        Dim strText As String
        If TypeOf objValue Is Date Then
            strText = IIf(CDate(objValue) = CalnoRixConstant.MinDate, "", Format(objValue, "yyyyMMdd")).ToString
        ElseIf TypeOf objValue Is Double Then
            strText = Format(objValue, "############0.00")
        Else
            strText = Escape(Convert.ToString(objValue))
        End If
        Return "<" & strName & ">" & strText & "</" & strName & ">"
    End Function
End Class
