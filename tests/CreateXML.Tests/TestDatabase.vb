Imports System.IO
Imports Microsoft.Win32

' The tests share the settings in the registry, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Points the library's settings at a new folder holding a database made from the schema script.
''' </summary>
Public Class TestDatabase
    ''' <summary>
    ''' Makes the database and returns its folder, ending with a separator.
    ''' </summary>
    Public Shared Function Create(Optional ByVal strDatabaseType As String = "SQLite") As String
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), "CreateXML-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(strFolder)
        Using objKey As RegistryKey = Registry.CurrentUser.CreateSubKey(CalnoRix.Utilities.CalnoRixRegReader.KeyName)
            objKey.SetValue("DatabaseType", strDatabaseType)
            objKey.SetValue("DatabaseDirectory", strFolder)
            objKey.SetValue("XMLDirectory", Path.Combine(Windows.Forms.Application.StartupPath, "XML"))
            ' A free port for the SQL Server stand-in, so that test runs side by side do not meet.
            Dim objListener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            objListener.Start()
            objKey.SetValue("SqlServerPort", CStr(CType(objListener.LocalEndpoint, Net.IPEndPoint).Port))
            objListener.Stop()
        End Using
        Using objConnection As New System.Data.SQLite.SQLiteConnection("Data Source=" & strFolder & "CreateXML.db")
            objConnection.Open()
            Using objCommand As New System.Data.SQLite.SQLiteCommand(File.ReadAllText(Path.Combine(Windows.Forms.Application.StartupPath, "Database", "CreateXML.sql")), objConnection)
                objCommand.ExecuteNonQuery()
            End Using
        End Using
        Return strFolder
    End Function
End Class
