Namespace Global.TradEConnectShared.Structures
    ''' <summary>
    ''' A tariff code of the master code table ttec_harmonise_system_code; a structure with every member unset (InhouseShortCode Nothing) stands for no record.
    ''' </summary>
    Public Structure structHarmoniseSystemCode
        ''' <summary>The short code of the tariff code.</summary>
        Public Property InhouseShortCode As String
        ''' <summary>The tariff code.</summary>
        Public Property HSCode As String
        ''' <summary>The trade classification code.</summary>
        Public Property SITCCode As String
        ''' <summary>Part 1 of the description.</summary>
        Public Property Description1 As String
        ''' <summary>Part 2 of the description.</summary>
        Public Property Description2 As String
        ''' <summary>Part 3 of the description.</summary>
        Public Property Description3 As String
        ''' <summary>Part 4 of the description.</summary>
        Public Property Description4 As String
        ''' <summary>Part 5 of the description.</summary>
        Public Property Description5 As String
        ''' <summary>Part 6 of the description.</summary>
        Public Property Description6 As String
        ''' <summary>Part 7 of the description.</summary>
        Public Property Description7 As String
        ''' <summary>Part 8 of the description.</summary>
        Public Property Description8 As String
        ''' <summary>Part 9 of the description.</summary>
        Public Property Description9 As String
        ''' <summary>Part 10 of the description.</summary>
        Public Property Description10 As String
        ''' <summary>Part 11 of the description.</summary>
        Public Property Description11 As String
        ''' <summary>The unit of measurement.</summary>
        Public Property HSUOM As String
        ''' <summary>The type of the code.</summary>
        Public Property HSType As String
        ''' <summary>Whether the code is a six-digit code.</summary>
        Public Property SixDigitAHTNIndicator As Boolean
        ''' <summary>The brand.</summary>
        Public Property Brand As String
        ''' <summary>The model.</summary>
        Public Property Model As String
        ''' <summary>Whether the goods are controlled.</summary>
        Public Property ControlledIndicator As Boolean
        ''' <summary>Whether import is controlled.</summary>
        Public Property ImportIndicator As Boolean
        ''' <summary>Whether export is controlled.</summary>
        Public Property ExportIndicator As Boolean
        ''' <summary>Whether transhipment is controlled.</summary>
        Public Property TranshipmentIndicator As Boolean
        ''' <summary>The description of the duty rate.</summary>
        Public Property DutyRateDescription As String
        ''' <summary>The unit of the duty rate.</summary>
        Public Property DutyRateUOM As String
        ''' <summary>The type of the duty rate.</summary>
        Public Property DutyRateType As String
        ''' <summary>The full duty rate.</summary>
        Public Property DutyRate1Full As Double
        ''' <summary>The excise duty rate.</summary>
        Public Property DutyRate2Excise As Double
        ''' <summary>The third duty rate.</summary>
        Public Property DutyRate3 As Double
        ''' <summary>The rate of other tax.</summary>
        Public Property OtherTaxRate As Double
        ''' <summary>The preferential rate.</summary>
        Public Property PreferentialRate As Double
        ''' <summary>Whether the code may be used on import.</summary>
        Public Property POImportIndicator As Boolean
        ''' <summary>Whether the code may be used on export.</summary>
        Public Property POExportIndicator As Boolean
        ''' <summary>Whether the code may be used both ways.</summary>
        Public Property POBothIndicator As Boolean
        ''' <summary>The description of that use.</summary>
        Public Property PODescription As String
        ''' <summary>The controlling authorities on import.</summary>
        Public Property ImportCADescription As String
        ''' <summary>The controlling authorities on export.</summary>
        Public Property ExportCADescription As String
        ''' <summary>The controlling authorities on transhipment.</summary>
        Public Property TranshipmentCADescription As String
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
    End Structure
End Namespace
