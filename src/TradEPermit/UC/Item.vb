Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' An item of a declaration (temporary: the full class is on its way to main).
    ''' </summary>
    Public Class Item
        ''' <summary>The inward HAWB, HUCR or HBL number.</summary>
        Public Property InHAWBHUCRHBLNumber As String = ""
        ''' <summary>The outward HAWB, HUCR or HBL number.</summary>
        Public Property OutHAWBHUCRHBLNumber As String = ""
        ''' <summary>The job number of the declaration.</summary>
        Public Property JobNumber As String = ""
        ''' <summary>The CR number of the declaration.</summary>
        Public Property CRNumber As String = ""
        ''' <summary>The user ID of the declaration.</summary>
        Public Property UserID As String = ""
    End Class

    ''' <summary>
    ''' The items of a declaration (temporary).
    ''' </summary>
    Public Class Items
        Inherits List(Of Item)

        ''' <summary>Loads the items of a declaration (temporary: none).</summary>
        Public Sub LoadRecord(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            Clear()
        End Sub

        ''' <summary>Saves the items (temporary: nothing).</summary>
        Public Sub Save()
        End Sub
    End Class
End Namespace
