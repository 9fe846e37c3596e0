Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' A transport of a declaration (temporary: the full class is on its way to main).
    ''' </summary>
    Public Class Transport
        ''' <summary>"IN" for the inward transport, "OU" for the outward one.</summary>
        Public Property Direction As String = ""
        ''' <summary>The vessel or aircraft name.</summary>
        Public Property VesselName As String = ""
        ''' <summary>The MAWB, OUCR or OBL number.</summary>
        Public Property MAWBOUCROBLNumber As String = ""
        ''' <summary>The job number of the declaration.</summary>
        Public Property JobNumber As String = ""
        ''' <summary>The CR number of the declaration.</summary>
        Public Property CRNumber As String = ""
        ''' <summary>The user ID of the declaration.</summary>
        Public Property UserID As String = ""
    End Class

    ''' <summary>
    ''' The transports of a declaration (temporary).
    ''' </summary>
    Public Class Transports
        Inherits List(Of Transport)

        ''' <summary>Loads the transports of a declaration (temporary: none).</summary>
        Public Sub LoadRecord(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            Clear()
        End Sub

        ''' <summary>Saves the transports (temporary: nothing).</summary>
        Public Sub Save()
        End Sub
    End Class
End Namespace
