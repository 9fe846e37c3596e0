Imports TradEPermit.UC

Namespace Global.TradEConnectUC
    ''' <summary>
    ''' A unit of measurement of the table ttec_unit_of_measurement.
    ''' </summary>
    Public Class UnitOfMeasurement
        Private Const mstrTable As String = "ttec_unit_of_measurement"

        ''' <summary>
        ''' An empty unit.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' The unit with the given code, not yet loaded.
        ''' </summary>
        Public Sub New(ByVal strUOMCode As String)
            UOMCode = strUOMCode
        End Sub

        ''' <summary>The unit's code; Nothing after LoadRecord found no such unit.</summary>
        Public Property UOMCode As String = ""
        ''' <summary>The unit's description.</summary>
        Public Property UOMDescription As String = ""

        ''' <summary>
        ''' Loads the unit with the code; sets UOMCode to Nothing when there is none.
        ''' </summary>
        Public Sub LoadRecord()
            If Not DataAccess.Load(Me, mstrTable, "UOMCode") Then UOMCode = Nothing
        End Sub

        ''' <summary>
        ''' Saves the unit in place of the unit with its code.
        ''' </summary>
        Public Sub Save()
            DataAccess.Save(Me, mstrTable, "UOMCode")
        End Sub
    End Class
End Namespace
