Namespace Global.TradEConnectShared.Structures
    ''' <summary>
    ''' A local place of the master code table ttec_singapore_place_code; a structure with every member unset (InhouseShortCode Nothing) stands for no record.
    ''' </summary>
    Public Structure structSingaporePlace
        ''' <summary>The short code of the place.</summary>
        Public Property InhouseShortCode As String
        ''' <summary>The place code.</summary>
        Public Property PlaceCode As String
        ''' <summary>The place description.</summary>
        Public Property PlaceDescription As String
        ''' <summary>The first line of the place's name and address.</summary>
        Public Property PlaceNameAddress1 As String
        ''' <summary>The second line.</summary>
        Public Property PlaceNameAddress2 As String
        ''' <summary>The third line.</summary>
        Public Property PlaceNameAddress3 As String
        ''' <summary>The category of the place.</summary>
        Public Property PlaceCategory As String
        ''' <summary>The release of the code table that brought the record.</summary>
        Public Property ReleaseNumber As String
        ''' <summary>The date of that release.</summary>
        Public Property ReleaseDate As Date
        ''' <summary>The release before it.</summary>
        Public Property PreviousReleaseNumber As String
        ''' <summary>The date of the release before it.</summary>
        Public Property PreviousReleaseDate As Date
        ''' <summary>The reference of the record in its release.</summary>
        Public Property ReferenceID As String
        ''' <summary>When the record takes effect.</summary>
        Public Property EffectiveDate As Date
        ''' <summary>When the record expires.</summary>
        Public Property ExpiryDate As Date
        ''' <summary>When the record was last written.</summary>
        Public Property TimeStamp As Date
    End Structure
End Namespace
