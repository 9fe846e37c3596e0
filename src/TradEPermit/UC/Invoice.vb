Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' An invoice of a declaration (temporary: the full class is on its way to main).
    ''' </summary>
    Public Class Invoice
        ''' <summary>Line 1 of the supplier or manufacturer name.</summary>
        Public Property SupplierManufacturerName1 As String = ""
        ''' <summary>The job number of the declaration.</summary>
        Public Property JobNumber As String = ""
        ''' <summary>The CR number of the declaration.</summary>
        Public Property CRNumber As String = ""
        ''' <summary>The user ID of the declaration.</summary>
        Public Property UserID As String = ""
    End Class

    ''' <summary>
    ''' The invoices of a declaration (temporary).
    ''' </summary>
    Public Class Invoices
        Inherits List(Of Invoice)

        ''' <summary>Loads the invoices of a declaration (temporary: none).</summary>
        Public Sub LoadRecord(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            Clear()
        End Sub

        ''' <summary>Saves the invoices (temporary: nothing).</summary>
        Public Sub Save()
        End Sub
    End Class
End Namespace
