Imports TradEPermit.UC

Namespace Global.TradEConnectUC
    ''' <summary>
    ''' A received port code, staged in ttec_international_port_code_temp.
    ''' </summary>
    Public Class InternationalPort
        Inherits CusComRecord

        ''' <summary>
        ''' An empty port.
        ''' </summary>
        Public Sub New()
            MyBase.New("ttec_international_port_code_temp", "PortCode")
        End Sub

        ''' <summary>
        ''' The port with the given code, holding the values of the master code table when it has
        ''' the code.
        ''' </summary>
        Public Sub New(ByVal strPortCode As String)
            Me.New()
            PortCode = strPortCode
            DataAccess.Load(Me, "ttec_international_port_code", "PortCode")
        End Sub

        ''' <summary>The port code.</summary>
        Public Property PortCode As String = ""
        ''' <summary>The port name.</summary>
        Public Property PortName As String = ""
        ''' <summary>The description of the port's use.</summary>
        Public Property PODescription As String = ""
    End Class
End Namespace
