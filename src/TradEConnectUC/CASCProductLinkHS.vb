Namespace Global.TradEConnectUC
    ''' <summary>
    ''' A received link of a controlled product code to a tariff code, staged in
    ''' ttec_casc_product_code_link_hs_temp.
    ''' </summary>
    Public Class CASCProductLinkHS
        Inherits CusComRecord

        ''' <summary>
        ''' An empty link.
        ''' </summary>
        Public Sub New()
            MyBase.New("ttec_casc_product_code_link_hs_temp", "InhouseShortCode", "CASCProductCode")
        End Sub

        ''' <summary>The short code of the tariff code.</summary>
        Public Property InhouseShortCode As String = ""
        ''' <summary>The product code.</summary>
        Public Property CASCProductCode As String = ""
        ''' <summary>The product quantity, as text.</summary>
        Public Property CASCProductQuantity As String = ""
        ''' <summary>The unit of the product quantity.</summary>
        Public Property CASCProductUOM As String = ""
        ''' <summary>The description.</summary>
        Public Property Description1 As String = ""
        ''' <summary>Whether import is controlled.</summary>
        Public Property ImportIndicator As Boolean
        ''' <summary>Whether export is controlled.</summary>
        Public Property ExportIndicator As Boolean
        ''' <summary>Whether transhipment is controlled.</summary>
        Public Property TranshipmentIndicator As Boolean
        ''' <summary>The controlling department on import.</summary>
        Public Property IMControlDepartement As String = ""
        ''' <summary>The controlling department on export.</summary>
        Public Property EXControlDepartement As String = ""
        ''' <summary>The controlling department on transhipment.</summary>
        Public Property TPControlDepartement As String = ""
        ''' <summary>The description of the department on import.</summary>
        Public Property IMCDDescription As String = ""
        ''' <summary>The description of the department on export.</summary>
        Public Property EXCDDescription As String = ""
        ''' <summary>The description of the department on transhipment.</summary>
        Public Property TPCDDescription As String = ""
    End Class
End Namespace
