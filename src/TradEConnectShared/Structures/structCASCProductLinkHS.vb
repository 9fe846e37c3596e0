Namespace Global.TradEConnectShared.Structures
    ''' <summary>
    ''' A link of a controlled product code to a tariff code, of the master code table ttec_casc_product_code_link_hs; a structure with every member unset (InhouseShortCode Nothing) stands for no record.
    ''' </summary>
    Public Structure structCASCProductLinkHS
        ''' <summary>The short code of the tariff code.</summary>
        Public Property InhouseShortCode As String
        ''' <summary>The product code.</summary>
        Public Property CASCProductCode As String
        ''' <summary>The product quantity.</summary>
        Public Property CASCProductQuantity As Double
        ''' <summary>The unit of the product quantity.</summary>
        Public Property CASCProductUOM As String
        ''' <summary>The description.</summary>
        Public Property Description1 As String
        ''' <summary>Whether import is controlled.</summary>
        Public Property ImportIndicator As Boolean
        ''' <summary>Whether export is controlled.</summary>
        Public Property ExportIndicator As Boolean
        ''' <summary>Whether transhipment is controlled.</summary>
        Public Property TranshipmentIndicator As Boolean
        ''' <summary>The controlling department on import.</summary>
        Public Property ImportControlDepartement As String
        ''' <summary>The controlling department on export.</summary>
        Public Property ExportControlDepartement As String
        ''' <summary>The controlling department on transhipment.</summary>
        Public Property TranshipmentControlDepartement As String
        ''' <summary>The description of the department on import.</summary>
        Public Property ImportCDDescription As String
        ''' <summary>The description of the department on export.</summary>
        Public Property ExportCDDescription As String
        ''' <summary>The description of the department on transhipment.</summary>
        Public Property TranshipmentCDDescription As String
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
