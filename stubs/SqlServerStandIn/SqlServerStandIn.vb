' A stand-in for SQL Server for the tests and the example, not a server: it listens on 127.0.0.1 at
' the port of the settings and answers SqlClient from the SQLite database of the settings.
Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports CalnoRix.Utilities

''' <summary>
''' A stand-in for SQL Server for the tests and the example: listens on 127.0.0.1 at the port that
''' CalnoRixRegReader.getConnString("SQLEXPRESS", "") names, on a background thread, and serves each
''' connection on a thread of its own (see StandInSession).
''' </summary>
Public Class SqlServerStandIn
    Implements IDisposable

    Private ReadOnly mobjListener As TcpListener

    Private Sub New(ByVal intPort As Integer)
        mobjListener = New TcpListener(IPAddress.Loopback, intPort)
        mobjListener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
    End Sub

    ''' <summary>
    ''' The port of the SQL Server in the settings' connection string.
    ''' </summary>
    Public Shared Function Port() As Integer
        Dim strDataSource As String = New SqlConnectionStringBuilder(CalnoRixRegReader.getConnString("SQLEXPRESS", "")).DataSource
        Return CInt(strDataSource.Substring(strDataSource.IndexOf(",") + 1))
    End Function

    ''' <summary>
    ''' Starts listening at the settings' port; Stop (or Dispose) ends it.
    ''' </summary>
    Public Shared Function Start() As SqlServerStandIn
        Dim objServer As New SqlServerStandIn(Port())
        objServer.mobjListener.Start()
        Dim objThread As New Thread(AddressOf objServer.accept)
        objThread.IsBackground = True
        objThread.Start()
        Return objServer
    End Function

    ''' <summary>
    ''' Takes each new connection and serves it on its own background thread.
    ''' </summary>
    Private Sub accept()
        Try
            Do
                Dim objSession As New StandInSession(mobjListener.AcceptTcpClient())
                Dim objThread As New Thread(AddressOf objSession.Run)
                objThread.IsBackground = True
                objThread.Start()
            Loop
        Catch ex As SocketException
            ' Stop closed the listener.
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    ''' <summary>
    ''' Stops listening; connections already open end when their clients close them.
    ''' </summary>
    Public Sub [Stop]()
        mobjListener.Stop()
    End Sub

    ''' <summary>
    ''' Stops listening.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        [Stop]()
    End Sub

    ''' <summary>
    ''' Run by hand: listens until Enter is pressed.
    ''' </summary>
    Public Shared Sub Main()
        Using objServer As SqlServerStandIn = Start()
            Console.WriteLine("Stand-in for SQL Server on 127.0.0.1," & Port() & "; Enter stops it.")
            Console.ReadLine()
        End Using
    End Sub
End Class
