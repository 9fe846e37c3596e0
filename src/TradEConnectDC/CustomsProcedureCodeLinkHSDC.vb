Imports TradEConnectShared.Structures

Namespace Global.TradEConnectDC
    ''' <summary>
    ''' The customs procedure code links of the master code table
    ''' ttec_customs_procedure_code_link_hs, one row per short code, additional procedure code and
    ''' customs procedure code.
    ''' </summary>
    Public Class CustomsProcedureCodeLinkHSDC
        Private Const mstrTable As String = "ttec_customs_procedure_code_link_hs"

        ''' <summary>
        ''' The first link of the given short code and customs procedure code; a structure with
        ''' every member unset (its InhouseShortCode Nothing) when there is none.
        ''' </summary>
        Public Function LoadRecordCusCom(ByVal strInhouseShortCode As String, ByVal strCustomsProcedureCode As String) As structCustomsProcedureCodeLinkHSTemp
            Return CodeTable.Load(Of structCustomsProcedureCodeLinkHSTemp)(mstrTable, "Inhouse_Short_Code", strInhouseShortCode, "Customs_Procedure_Code", strCustomsProcedureCode)
        End Function

        ''' <summary>
        ''' Stores a new link: the rows of the given codes are replaced.
        ''' </summary>
        Public Sub SaveCusCom(ByVal objRecord As structCustomsProcedureCodeLinkHSTemp, ByVal strInhouseShortCode As String, ByVal strCustomsProcedureCode As String)
            CodeTable.Replace(objRecord, mstrTable, "Inhouse_Short_Code", strInhouseShortCode, "Customs_Procedure_Code", strCustomsProcedureCode)
        End Sub

        ''' <summary>
        ''' Stores the changed link in place of the rows of the given codes.
        ''' </summary>
        Public Sub UpdateCusCom(ByVal objRecord As structCustomsProcedureCodeLinkHSTemp, ByVal strInhouseShortCode As String, ByVal strCustomsProcedureCode As String)
            CodeTable.Replace(objRecord, mstrTable, "Inhouse_Short_Code", strInhouseShortCode, "Customs_Procedure_Code", strCustomsProcedureCode)
        End Sub

        ''' <summary>
        ''' Deletes the link of the given codes.
        ''' </summary>
        Public Sub Delete(ByVal strInhouseShortCode As String, ByVal strAdditionalProcedureCode As String, ByVal strCustomsProcedureCode As String)
            TradEPermit.UC.DataAccess.Delete(mstrTable, "Inhouse_Short_Code", strInhouseShortCode, "Additional_Procedure_Code", strAdditionalProcedureCode, "Customs_Procedure_Code", strCustomsProcedureCode)
        End Sub
    End Class
End Namespace
