Imports CalnoRix.Utilities

Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The cargo part of a declaration.
    ''' </summary>
    Public Class Cargo
        Inherits DeclarationPart

        ''' <summary>The cargo packing type code.</summary>
        Public Property CargoPackingType As String = ""
        ''' <summary>The category of the release location.</summary>
        Public Property ReleaseLocationCategory As String = ""
        ''' <summary>The code of the release location.</summary>
        Public Property ReleaseLocationCode As String = ""
        ''' <summary>The in-house short code of the release location.</summary>
        Public Property ReleaseLocationShortCode As String = ""
        ''' <summary>The name and address of the release location.</summary>
        Public Property ReleaseLocationNameAddress As String = ""
        ''' <summary>The category of the receipt location.</summary>
        Public Property ReceiptLocationCategory As String = ""
        ''' <summary>The code of the receipt location.</summary>
        Public Property ReceiptLocationCode As String = ""
        ''' <summary>The in-house short code of the receipt location.</summary>
        Public Property ReceiptLocationShortCode As String = ""
        ''' <summary>The name and address of the receipt location.</summary>
        Public Property ReceiptLocationNameAddress As String = ""
        ''' <summary>The code of the storage location.</summary>
        Public Property StorageLocationCode As String = ""
        ''' <summary>The supply indicator.</summary>
        Public Property SupplyIndicator As Boolean
        ''' <summary>The start of the exhibition or temporary import period.</summary>
        Public Property ExhibitionTemporaryImportPeriodStart As Date = CalnoRixConstant.MinDate
        ''' <summary>The end of the exhibition or temporary import period.</summary>
        Public Property ExhibitionTemporaryImportPeriod As Date = CalnoRixConstant.MinDate
        ''' <summary>The removal start date.</summary>
        Public Property RemovalStartDate As Date = CalnoRixConstant.MinDate

        ''' <summary>The table of the part.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_cargo"
            End Get
        End Property
    End Class
End Namespace
