Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The summary totals of a declaration.
    ''' </summary>
    Public Class Summary
        Inherits DeclarationPart

        ''' <summary>The number of items.</summary>
        Public Property NumberOfItems As Integer
        ''' <summary>The total CIF/FOB value.</summary>
        Public Property TotalCIFFOBAmount As Double
        ''' <summary>The total outer packs.</summary>
        Public Property TotalOuterPackValue As Double
        ''' <summary>The unit of the outer packs.</summary>
        Public Property TotalOuterPackUOM As String = ""
        ''' <summary>The total gross weight.</summary>
        Public Property TotalGrossWeightValue As Double
        ''' <summary>The unit of the gross weight.</summary>
        Public Property TotalGrossWeightUOM As String = ""
        ''' <summary>The total GST.</summary>
        Public Property TotalGoodsServicesTaxAmount As Double
        ''' <summary>The total excise duty.</summary>
        Public Property TotalExciseDutyAmount As Double
        ''' <summary>The total customs duty.</summary>
        Public Property TotalCustomsDutyAmount As Double
        ''' <summary>The total other tax.</summary>
        Public Property TotalOtherTaxAmount As Double
        ''' <summary>The total amount payable.</summary>
        Public Property TotalAmountPayable As Double
        ''' <summary>The total GST refund.</summary>
        Public Property TotalGoodsServicesTaxRefundAmount As Double
        ''' <summary>The total excise duty refund.</summary>
        Public Property TotalExciseDutyRefundAmount As Double
        ''' <summary>The total customs duty refund.</summary>
        Public Property TotalCustomsDutyRefundAmount As Double
        ''' <summary>The total other tax refund.</summary>
        Public Property TotalOtherTaxRefundAmount As Double

        ''' <summary>The table of the part.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_summary"
            End Get
        End Property
    End Class
End Namespace
