Imports CalnoRix.Utilities

Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' One transport of a declaration: the inward ("IN") or the outward ("OU") one, told apart by
    ''' Direction. Stored in ttec_ted_transport under the declaration's job number, CR number and
    ''' user ID.
    ''' </summary>
    Public Class Transport
        Inherits DeclarationPart

        ''' <summary>The table of the part.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_transport"
            End Get
        End Property

        ''' <summary>"IN" for the inward transport, "OU" for the outward one.</summary>
        Public Property Direction As String = ""
        ''' <summary>The mode of transport.</summary>
        Public Property TransportModeCode As String = ""
        ''' <summary>The voyage or flight number.</summary>
        Public Property TransportID As String = ""
        ''' <summary>The vessel or aircraft name.</summary>
        Public Property VesselName As String = ""
        ''' <summary>The MAWB, OUCR or OBL number.</summary>
        Public Property MAWBOUCROBLNumber As String = ""
        ''' <summary>The date of arrival (inward).</summary>
        Public Property ArrivalDate As Date = CalnoRixConstant.MinDate
        ''' <summary>The loading port (inward).</summary>
        Public Property LoadingPort As String = ""
        ''' <summary>The departure location code (outward).</summary>
        Public Property VesselLocationCode As String = ""
        ''' <summary>The departure location name (outward).</summary>
        Public Property VesselLocationName As String = ""
        ''' <summary>The type of vessel (outward).</summary>
        Public Property VesselType As String = ""
        ''' <summary>The net register tonnage (outward).</summary>
        Public Property NetRegisterTonnage As Double
        ''' <summary>The vessel nationality (outward).</summary>
        Public Property VesselNationality As String = ""
        ''' <summary>The towing vessel's ID (outward).</summary>
        Public Property TowingVesselID As String = ""
        ''' <summary>The towing vessel's name (outward).</summary>
        Public Property TowingVesselName As String = ""
        ''' <summary>The next loading port (outward).</summary>
        Public Property LoadingNextPort As String = ""
        ''' <summary>The final loading port (outward).</summary>
        Public Property LoadingFinalPort As String = ""
        ''' <summary>The date of departure (outward).</summary>
        Public Property DepartureDate As Date = CalnoRixConstant.MinDate
        ''' <summary>The discharge port (outward).</summary>
        Public Property DischargePort As String = ""
        ''' <summary>The final destination country (outward).</summary>
        Public Property FinalDestinationCountry As String = ""
    End Class

    ''' <summary>
    ''' The transports of a declaration, inward before outward.
    ''' </summary>
    Public Class Transports
        Inherits PartList(Of Transport)

        ''' <summary>The table of the rows.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_transport"
            End Get
        End Property

        ''' <summary>The inward transport first, then the outward one.</summary>
        Protected Overrides ReadOnly Property OrderBy As String
            Get
                Return "Direction"
            End Get
        End Property
    End Class
End Namespace
