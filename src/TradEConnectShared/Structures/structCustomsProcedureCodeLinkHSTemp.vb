Namespace Global.TradEConnectShared.Structures
    ''' <summary>
    ''' A link of a customs procedure code to a tariff code, of the master code table ttec_customs_procedure_code_link_hs; a structure with every member unset (InhouseShortCode Nothing) stands for no record.
    ''' </summary>
    Public Structure structCustomsProcedureCodeLinkHSTemp
        ''' <summary>The short code of the link.</summary>
        Public Property InhouseShortCode As String
        ''' <summary>The customs procedure code.</summary>
        Public Property CustomsProcedureCode As String
        ''' <summary>The additional procedure code.</summary>
        Public Property AdditionalProcedureCode As String
        ''' <summary>The description.</summary>
        Public Property Description As String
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
