Imports TradEConnectShared.Structures

Namespace Global.TradEConnectDC
    ''' <summary>
    ''' The port of the master code table ttec_international_port_code.
    ''' </summary>
    Public Class InternationalPortDC

        ''' <summary>
        ''' The port with the given port code; a structure with every member unset (its PortCode Nothing) when
        ''' there is none.
        ''' </summary>
        Public Function LoadRecord(ByVal strPortCode As String) As structInternationalPort
            Return CodeTable.Load(Of structInternationalPort)("ttec_international_port_code", "Port_Code", strPortCode)
        End Function

        ''' <summary>
        ''' Stores a new port: the row with the given port code is replaced.
        ''' </summary>
        Public Sub Save(ByVal objRecord As structInternationalPort, ByVal strPortCode As String)
            CodeTable.Replace(objRecord, "ttec_international_port_code", "Port_Code", strPortCode)
        End Sub

        ''' <summary>
        ''' Stores the changed port in place of the row with the given port code.
        ''' </summary>
        Public Sub Update(ByVal objRecord As structInternationalPort, ByVal strPortCode As String)
            CodeTable.Replace(objRecord, "ttec_international_port_code", "Port_Code", strPortCode)
        End Sub

        ''' <summary>
        ''' Deletes the port with the given port code.
        ''' </summary>
        Public Sub Delete(ByVal strPortCode As String)
            TradEPermit.UC.DataAccess.Delete("ttec_international_port_code", "Port_Code", strPortCode)
        End Sub
    End Class
End Namespace
