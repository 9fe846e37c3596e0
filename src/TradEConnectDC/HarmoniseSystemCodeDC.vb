Imports TradEConnectShared.Structures

Namespace Global.TradEConnectDC
    ''' <summary>
    ''' The tariff code of the master code table ttec_harmonise_system_code.
    ''' </summary>
    Public Class HarmoniseSystemCodeDC

        ''' <summary>
        ''' The tariff code with the given short code; a structure with every member unset (its InhouseShortCode Nothing) when
        ''' there is none.
        ''' </summary>
        Public Function LoadRecordByShCd(ByVal strInhouseShortCode As String) As structHarmoniseSystemCode
            Return CodeTable.Load(Of structHarmoniseSystemCode)("ttec_harmonise_system_code", "Inhouse_Short_Code", strInhouseShortCode)
        End Function

        ''' <summary>
        ''' Stores a new tariff code: the row with the given short code is replaced.
        ''' </summary>
        Public Sub Save(ByVal objRecord As structHarmoniseSystemCode, ByVal strInhouseShortCode As String)
            CodeTable.Replace(objRecord, "ttec_harmonise_system_code", "Inhouse_Short_Code", strInhouseShortCode)
        End Sub

        ''' <summary>
        ''' Stores the changed tariff code in place of the row with the given short code.
        ''' </summary>
        Public Sub UpdateHSOnly(ByVal objRecord As structHarmoniseSystemCode, ByVal strInhouseShortCode As String)
            CodeTable.Replace(objRecord, "ttec_harmonise_system_code", "Inhouse_Short_Code", strInhouseShortCode)
        End Sub

        ''' <summary>
        ''' Deletes the tariff code with the given short code.
        ''' </summary>
        Public Sub Delete(ByVal strInhouseShortCode As String)
            TradEPermit.UC.DataAccess.Delete("ttec_harmonise_system_code", "Inhouse_Short_Code", strInhouseShortCode)
        End Sub
    End Class
End Namespace
