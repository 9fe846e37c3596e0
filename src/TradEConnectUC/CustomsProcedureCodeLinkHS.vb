Imports TradEPermit.UC

Namespace Global.TradEConnectUC
    ''' <summary>
    ''' A received link of a customs procedure code to a tariff code, staged in
    ''' ttec_customs_procedure_code_link_hs_temp.
    ''' </summary>
    Public Class CustomsProcedureCodeLinkHS
        Inherits CusComRecord

        ''' <summary>
        ''' An empty link.
        ''' </summary>
        Public Sub New()
            MyBase.New("ttec_customs_procedure_code_link_hs_temp", "InhouseShortCode", "AdditionalProcedureCode", "CustomsProcedureCode")
        End Sub

        ''' <summary>
        ''' The link with the given short code, holding the values of the first link of the master
        ''' code table with that code, if any.
        ''' </summary>
        Public Sub New(ByVal strInhouseShortCode As String)
            Me.New()
            InhouseShortCode = strInhouseShortCode
            DataAccess.Load(Me, "ttec_customs_procedure_code_link_hs", "InhouseShortCode")
        End Sub

        ''' <summary>The short code of the link.</summary>
        Public Property InhouseShortCode As String = ""
        ''' <summary>The customs procedure code.</summary>
        Public Property CustomsProcedureCode As String = ""
        ''' <summary>The additional procedure code.</summary>
        Public Property AdditionalProcedureCode As String = ""
        ''' <summary>The description.</summary>
        Public Property Description As String = ""
    End Class
End Namespace
