Namespace Global.TradEConnectUC
    ''' <summary>
    ''' A received tariff code, staged in ttec_harmonise_system_code_temp.
    ''' </summary>
    Public Class HarmoniseSystemCode
        Inherits CusComRecord

        ''' <summary>
        ''' An empty tariff code.
        ''' </summary>
        Public Sub New()
            MyBase.New("ttec_harmonise_system_code_temp", "InhouseShortCode")
        End Sub

        ''' <summary>
        ''' Replaces the staged row of the short code by the record. "HSOnly", the one kind
        ''' called, touches the tariff code's own row only.
        ''' </summary>
        Public Overloads Sub UpdateCusCom(ByVal strUpdateType As String)
            UpdateCusCom()
        End Sub

        ''' <summary>The short code of the tariff code.</summary>
        Public Property InhouseShortCode As String = ""
        ''' <summary>The tariff code.</summary>
        Public Property HSCode As String = ""
        ''' <summary>The unit of measurement.</summary>
        Public Property HSUOM As String = ""
        ''' <summary>The type of the code.</summary>
        Public Property HSType As String = ""
        ''' <summary>Part 1 of the description.</summary>
        Public Property Description1 As String = ""
        ''' <summary>Part 2 of the description.</summary>
        Public Property Description2 As String = ""
        ''' <summary>Part 3 of the description.</summary>
        Public Property Description3 As String = ""
        ''' <summary>Part 4 of the description.</summary>
        Public Property Description4 As String = ""
        ''' <summary>Part 5 of the description.</summary>
        Public Property Description5 As String = ""
        ''' <summary>Part 6 of the description.</summary>
        Public Property Description6 As String = ""
        ''' <summary>Part 7 of the description.</summary>
        Public Property Description7 As String = ""
        ''' <summary>Part 8 of the description.</summary>
        Public Property Description8 As String = ""
        ''' <summary>Part 9 of the description.</summary>
        Public Property Description9 As String = ""
        ''' <summary>Part 10 of the description.</summary>
        Public Property Description10 As String = ""
        ''' <summary>Part 11 of the description.</summary>
        Public Property Description11 As String = ""
        ''' <summary>Whether import is controlled.</summary>
        Public Property ImportIndicator As Boolean
        ''' <summary>Whether export is controlled.</summary>
        Public Property ExportIndicator As Boolean
        ''' <summary>Whether transhipment is controlled.</summary>
        Public Property TranshipmentIndicator As Boolean
        ''' <summary>The controlling authorities on import.</summary>
        Public Property ImportCADescription As String = ""
        ''' <summary>The controlling authorities on export.</summary>
        Public Property ExportCADescription As String = ""
        ''' <summary>The controlling authorities on transhipment.</summary>
        Public Property TranshipmentCADescription As String = ""
    End Class
End Namespace
