Imports Microsoft.Win32

Namespace Global.CalnoRix.Utilities
    ''' <summary>
    ''' Reads the library's settings from the registry, under HKEY_CURRENT_USER\Software\CreateXML
    ''' (the README lists the value names).
    ''' </summary>
    Public NotInheritable Class CalnoRixRegReader
        Public Const KeyName As String = "Software\CreateXML"

        Private Shared mblnIsUsingDBExtPath As Nullable(Of Boolean)

        ''' <summary>
        ''' Reads one value of the settings key, or the default when it is not set.
        ''' </summary>
        Private Shared Function getValue(ByVal strName As String, ByVal strDefault As String) As String
            Dim objKey As RegistryKey = Registry.CurrentUser.OpenSubKey(KeyName)
            If objKey Is Nothing Then Return strDefault
            Try
                Dim objValue As Object = objKey.GetValue(strName)
                If objValue Is Nothing Then Return strDefault
                Return CStr(objValue)
            Finally
                objKey.Close()
            End Try
        End Function

        ''' <summary>
        ''' Ends a folder with a separator, since the callers join file names to it with none.
        ''' </summary>
        Private Shared Function withSeparator(ByVal strFolder As String) As String
            If strFolder.EndsWith("\") Or strFolder.EndsWith("/") Then Return strFolder
            Return strFolder & System.IO.Path.DirectorySeparatorChar
        End Function

        ''' <summary>
        ''' SQLite or SQLEXPRESS.
        ''' </summary>
        Public Shared Function getDatabaseType() As String
            Return getValue("DatabaseType", "SQLite")
        End Function

        ''' <summary>
        ''' The folder of the database file and of the report data files.
        ''' </summary>
        Public Shared Function getDatabaseDirectory() As String
            Return withSeparator(getValue("DatabaseDirectory", System.Windows.Forms.Application.StartupPath))
        End Function

        ''' <summary>
        ''' The folder of the lookup files.
        ''' </summary>
        Public Shared Function getXMLDirectory() As String
            Return withSeparator(getValue("XMLDirectory", System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "XML")))
        End Function

        ''' <summary>
        ''' Whether the SQLite database file is the one at DatabaseExtPath rather than the one in
        ''' the database directory.
        ''' </summary>
        Public Shared Property isUsingDBExtPath() As Boolean
            Get
                If Not mblnIsUsingDBExtPath.HasValue Then
                    mblnIsUsingDBExtPath = (getValue("DatabaseExtPath", "").Length > 0)
                End If
                Return mblnIsUsingDBExtPath.Value
            End Get
            Set(ByVal value As Boolean)
                mblnIsUsingDBExtPath = value
            End Set
        End Property

        ''' <summary>
        ''' The connection string of the given database type: the SQLite database file, or the SQL
        ''' Server at 127.0.0.1 and the port of the settings.
        ''' </summary>
        Public Shared Function getConnString(ByVal strDatabaseType As String, ByVal strDatabaseName As String) As String
            If strDatabaseName = "" Then strDatabaseName = getValue("DatabaseName", "CreateXML")
            If strDatabaseType = "SQLEXPRESS" Then
                Return "Data Source=127.0.0.1," & getValue("SqlServerPort", "14330") & ";Initial Catalog=" & strDatabaseName &
                    ";User ID=" & getValue("SqlServerUser", "CreateXML") & ";Password=" & getValue("SqlServerPassword", "")
            End If
            Dim strFile As String = getDatabaseDirectory() & strDatabaseName & ".db"
            If isUsingDBExtPath Then strFile = getValue("DatabaseExtPath", strFile)
            Return "Data Source=" & strFile
        End Function

        ''' <summary>
        ''' A link or value of the settings that the product keeps under the given name.
        ''' </summary>
        Public Shared Function getUsefulLink(ByVal strName As String) As String
            Return getValue(strName, "")
        End Function
    End Class
End Namespace
