Imports System.Xml

Namespace Global.CalnoRix.Utilities
    ''' <summary>
    ''' Reads the lookup files. Each file holds rows of columns, the code in the first column:
    ''' &lt;Lookup&gt;&lt;Row&gt;&lt;Column&gt;code&lt;/Column&gt;&lt;Column&gt;description&lt;/Column&gt;...&lt;/Row&gt;&lt;/Lookup&gt;
    ''' </summary>
    Public Class CalnoRixData
        ''' <summary>
        ''' The column after the code, counted from 1, of the row whose code is the given one; the
        ''' empty string when no row has it. objReserved is not used.
        ''' </summary>
        Public Function GetDescription(ByVal strCode As String, ByVal strXmlFile As String, ByVal objReserved As Object, ByVal intColumn As Integer) As String
            Dim objDocument As New XmlDocument
            objDocument.XmlResolver = Nothing
            objDocument.Load(strXmlFile)
            For Each objRow As XmlNode In objDocument.DocumentElement.SelectNodes("Row")
                Dim objColumns As XmlNodeList = objRow.SelectNodes("Column")
                If objColumns.Count > intColumn AndAlso objColumns(0).InnerText = strCode Then
                    Return objColumns(intColumn).InnerText
                End If
            Next
            Return ""
        End Function

        ''' <summary>
        ''' The document type reference of a code: read like GetDescription.
        ''' </summary>
        Public Function GetDocTypeRef(ByVal strCode As String, ByVal strXmlFile As String, ByVal objReserved As Object, ByVal intColumn As Integer) As String
            Return GetDescription(strCode, strXmlFile, objReserved, intColumn)
        End Function
    End Class
End Namespace
