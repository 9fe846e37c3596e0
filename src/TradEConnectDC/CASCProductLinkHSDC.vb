Imports TradEConnectShared.Structures

Namespace Global.TradEConnectDC
    ''' <summary>
    ''' The product code links of the master code table ttec_casc_product_code_link_hs, one row per
    ''' short code and product code.
    ''' </summary>
    Public Class CASCProductLinkHSDC
        Private Const mstrTable As String = "ttec_casc_product_code_link_hs"

        ''' <summary>
        ''' The link of the given short code and product code; a structure with every member unset
        ''' (its InhouseShortCode Nothing) when there is none.
        ''' </summary>
        Public Function LoadRecord(ByVal strInhouseShortCode As String, ByVal strCASCProductCode As String) As structCASCProductLinkHS
            Return CodeTable.Load(Of structCASCProductLinkHS)(mstrTable, "Inhouse_Short_Code", strInhouseShortCode, "CASC_Product_Code", strCASCProductCode)
        End Function

        ''' <summary>
        ''' Stores a new link: the row of the given codes is replaced.
        ''' </summary>
        Public Sub Save(ByVal objRecord As structCASCProductLinkHS, ByVal strInhouseShortCode As String, ByVal strCASCProductCode As String)
            CodeTable.Replace(objRecord, mstrTable, "Inhouse_Short_Code", strInhouseShortCode, "CASC_Product_Code", strCASCProductCode)
        End Sub

        ''' <summary>
        ''' Stores the changed link in place of the row of the given codes.
        ''' </summary>
        Public Sub Update(ByVal objRecord As structCASCProductLinkHS, ByVal strInhouseShortCode As String, ByVal strCASCProductCode As String)
            CodeTable.Replace(objRecord, mstrTable, "Inhouse_Short_Code", strInhouseShortCode, "CASC_Product_Code", strCASCProductCode)
        End Sub

        ''' <summary>
        ''' Deletes the link of the given codes.
        ''' </summary>
        Public Sub Delete(ByVal strInhouseShortCode As String, ByVal strCASCProductCode As String)
            TradEPermit.UC.DataAccess.Delete(mstrTable, "Inhouse_Short_Code", strInhouseShortCode, "CASC_Product_Code", strCASCProductCode)
        End Sub
    End Class
End Namespace
