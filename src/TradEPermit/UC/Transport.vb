Imports CalnoRix.Utilities

Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' One transport of a declaration: the inward ("IN") or the outward ("OU") one, told apart by
    ''' Direction. Stored in ttec_ted_transport under the declaration's job number, CR number and
    ''' user ID.
    ''' </summary>
    Public Class Transport
        ''' <summary>The job number of the declaration.</summary>
        Public Property JobNumber As String = ""
        ''' <summary>The CR number of the declaration.</summary>
        Public Property CRNumber As String = ""
        ''' <summary>The user ID of the declaration.</summary>
        Public Property UserID As String = ""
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
        Inherits List(Of Transport)

        Private Const strTable As String = "ttec_ted_transport"
        Private strKeys() As String = {"", "", ""}

        ''' <summary>
        ''' Loads the transports of a declaration, replacing the list's entries.
        ''' </summary>
        Public Sub LoadRecord(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            strKeys = New String() {strJobNumber, strCRNumber, strUserID}
            Clear()
            AddRange(DataAccess.LoadAll(Of Transport)(strTable, "Direction", "Job_Number", strJobNumber, "CR_Number", strCRNumber, "User_ID", strUserID))
        End Sub

        ''' <summary>
        ''' Replaces the declaration's stored transports by the list's entries. The declaration is the
        ''' one given to LoadRecord, else the one of the first entry.
        ''' </summary>
        Public Sub Save()
            If strKeys(0) = "" AndAlso Count > 0 Then strKeys = New String() {Item(0).JobNumber, Item(0).CRNumber, Item(0).UserID}
            DataAccess.Delete(strTable, "Job_Number", strKeys(0), "CR_Number", strKeys(1), "User_ID", strKeys(2))
            For Each objTransport As Transport In Me
                objTransport.JobNumber = strKeys(0)
                objTransport.CRNumber = strKeys(1)
                objTransport.UserID = strKeys(2)
                DataAccess.Insert(objTransport, strTable)
            Next
        End Sub
    End Class
End Namespace
