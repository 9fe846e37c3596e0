Namespace Global.CalnoRix.Utilities
    ''' <summary>
    ''' Logs exceptions.
    ''' </summary>
    Public NotInheritable Class CalnoRixExceptionEvent
        ''' <summary>
        ''' Appends the exception to Error.log in the database directory and shows nothing.
        ''' </summary>
        Public Shared Sub LogNoPrompt(ByVal ex As Exception)
            System.IO.File.AppendAllText(CalnoRixRegReader.getDatabaseDirectory() & "Error.log",
                Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & ex.ToString() & Environment.NewLine)
        End Sub
    End Class
End Namespace
