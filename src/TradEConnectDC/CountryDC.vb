Imports TradEConnectShared.Structures

Namespace Global.TradEConnectDC
    ''' <summary>
    ''' The country of the master code table ttec_country_code.
    ''' </summary>
    Public Class CountryDC

        ''' <summary>
        ''' The country with the given country code; a structure with every member unset (its CountryCode Nothing) when
        ''' there is none.
        ''' </summary>
        Public Function LoadRecord(ByVal strCountryCode As String) As structCountry
            Return CodeTable.Load(Of structCountry)("ttec_country_code", "Country_Code", strCountryCode)
        End Function

        ''' <summary>
        ''' Stores a new country: the row with the given country code is replaced.
        ''' </summary>
        Public Sub Save(ByVal objRecord As structCountry, ByVal strCountryCode As String)
            CodeTable.Replace(objRecord, "ttec_country_code", "Country_Code", strCountryCode)
        End Sub

        ''' <summary>
        ''' Stores the changed country in place of the row with the given country code.
        ''' </summary>
        Public Sub Update(ByVal objRecord As structCountry, ByVal strCountryCode As String)
            CodeTable.Replace(objRecord, "ttec_country_code", "Country_Code", strCountryCode)
        End Sub

        ''' <summary>
        ''' Deletes the country with the given country code.
        ''' </summary>
        Public Sub Delete(ByVal strCountryCode As String)
            TradEPermit.UC.DataAccess.Delete("ttec_country_code", "Country_Code", strCountryCode)
        End Sub
    End Class
End Namespace
