Imports TradEPermit.UC

Namespace Global.TradEConnectUC
    ''' <summary>
    ''' A received country code, staged in ttec_country_code_temp.
    ''' </summary>
    Public Class Country
        Inherits CusComRecord

        ''' <summary>
        ''' An empty country.
        ''' </summary>
        Public Sub New()
            MyBase.New("ttec_country_code_temp", "CountryCode")
        End Sub

        ''' <summary>
        ''' The country with the given code, holding the values of the master code table when it
        ''' has the code.
        ''' </summary>
        Public Sub New(ByVal strCountryCode As String)
            Me.New()
            CountryCode = strCountryCode
            DataAccess.Load(Me, "ttec_country_code", "CountryCode")
        End Sub

        ''' <summary>The country code.</summary>
        Public Property CountryCode As String = ""
        ''' <summary>The country name.</summary>
        Public Property CountryName As String = ""
    End Class
End Namespace
