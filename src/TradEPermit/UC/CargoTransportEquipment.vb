Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' A container or other transport equipment of a declaration's cargo.
    ''' </summary>
    Public Class CargoTransportEquipment
        Inherits DeclarationPart

        ''' <summary>The position of the row in its list, from 1.</summary>
        Public Property SequenceNumber As Integer
        ''' <summary>The equipment ID.</summary>
        Public Property EquipmentID As String = ""
        ''' <summary>The size and type code as given.</summary>
        Public Property SizeTypeCode As String = ""
        ''' <summary>The size code.</summary>
        Public Property SizeCode As String = ""
        ''' <summary>The type code.</summary>
        Public Property TypeCode As String = ""
        ''' <summary>The weight of the equipment.</summary>
        Public Property EquipmentWeightMeasureNumeric As Integer
        ''' <summary>The seal ID.</summary>
        Public Property TransportEquipmentSealID As String = ""

        ''' <summary>The table of the part.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_cargo_transport_equipment"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The transport equipment of a declaration's cargo.
    ''' </summary>
    Public Class CargoTransportEquipments
        Inherits PartList(Of CargoTransportEquipment)

        ''' <summary>The table of the rows.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_cargo_transport_equipment"
            End Get
        End Property
    End Class
End Namespace
