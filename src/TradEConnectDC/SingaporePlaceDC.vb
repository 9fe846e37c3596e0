Imports TradEConnectShared.Structures

Namespace Global.TradEConnectDC
    ''' <summary>
    ''' The place of the master code table ttec_singapore_place_code.
    ''' </summary>
    Public Class SingaporePlaceDC

        ''' <summary>
        ''' The place with the given short code; a structure with every member unset (its InhouseShortCode Nothing) when
        ''' there is none.
        ''' </summary>
        Public Function LoadRecordByShCd(ByVal strInhouseShortCode As String) As structSingaporePlace
            Return CodeTable.Load(Of structSingaporePlace)("ttec_singapore_place_code", "Inhouse_Short_Code", strInhouseShortCode)
        End Function

        ''' <summary>
        ''' Stores a new place: the row with the given short code is replaced.
        ''' </summary>
        Public Sub Save(ByVal objRecord As structSingaporePlace, ByVal strInhouseShortCode As String)
            CodeTable.Replace(objRecord, "ttec_singapore_place_code", "Inhouse_Short_Code", strInhouseShortCode)
        End Sub

        ''' <summary>
        ''' Stores the changed place in place of the row with the given short code.
        ''' </summary>
        Public Sub Update(ByVal objRecord As structSingaporePlace, ByVal strInhouseShortCode As String)
            CodeTable.Replace(objRecord, "ttec_singapore_place_code", "Inhouse_Short_Code", strInhouseShortCode)
        End Sub

        ''' <summary>
        ''' Deletes the place with the given short code.
        ''' </summary>
        Public Sub Delete(ByVal strInhouseShortCode As String)
            TradEPermit.UC.DataAccess.Delete("ttec_singapore_place_code", "Inhouse_Short_Code", strInhouseShortCode)
        End Sub
    End Class
End Namespace
