Namespace Global.TradEConnectShared.Structures
    ''' <summary>
    ''' A country of the master code table ttec_country_code; a structure with every member unset (CountryCode Nothing) stands for no record.
    ''' </summary>
    Public Structure structCountry
        ''' <summary>The country code.</summary>
        Public Property CountryCode As String
        ''' <summary>The country name.</summary>
        Public Property CountryName As String
        ''' <summary>Whether the code may be used on import.</summary>
        Public Property POImportIndicator As Boolean
        ''' <summary>Whether the code may be used on export.</summary>
        Public Property POExportIndicator As Boolean
        ''' <summary>Whether the code may be used both ways.</summary>
        Public Property POBothIndicator As Boolean
        ''' <summary>The description of that use.</summary>
        Public Property PODescription As String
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
