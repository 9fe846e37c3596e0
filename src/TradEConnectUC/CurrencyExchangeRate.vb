Imports TradEPermit.UC

Namespace Global.TradEConnectUC
    ''' <summary>
    ''' A customs exchange rate of a currency for a period, stored in ttec_currency_exchange_rate.
    ''' </summary>
    Public Class CurrencyExchangeRate
        Private Const mstrTable As String = "ttec_currency_exchange_rate"

        ''' <summary>The currency code.</summary>
        Public Property CurrencyCode As String = ""
        ''' <summary>The currency description.</summary>
        Public Property CurrencyDescription As String = ""
        ''' <summary>The rate of one unit of the currency.</summary>
        Public Property CurrencyExchangeRate As Double
        ''' <summary>The number of units the rate was quoted for.</summary>
        Public Property UnitRate As Double
        ''' <summary>The country of the currency.</summary>
        Public Property CountryCode As String = ""
        ''' <summary>The issue date; unset (Nothing) until given.</summary>
        Public Property IssueDate As Date
        ''' <summary>The first day of the period; unset (Nothing) until given.</summary>
        Public Property StartDate As Date
        ''' <summary>The last day of the period; unset (Nothing) until given.</summary>
        Public Property EndDate As Date
        ''' <summary>The first remark.</summary>
        Public Property Remarks1 As String = ""
        ''' <summary>The second remark.</summary>
        Public Property Remarks2 As String = ""
        ''' <summary>The third remark.</summary>
        Public Property Remarks3 As String = ""
        ''' <summary>The fourth remark.</summary>
        Public Property Remarks4 As String = ""
        ''' <summary>The fifth remark.</summary>
        Public Property Remarks5 As String = ""

        ''' <summary>
        ''' Deletes the rates of the currency with the issue date.
        ''' </summary>
        Public Sub DeleteRecord(ByVal dteIssueDate As Date, ByVal strCurrencyCode As String)
            DataAccess.Delete(mstrTable, "Issue_Date", dteIssueDate, "Currency_Code", strCurrencyCode)
        End Sub

        ''' <summary>
        ''' Inserts the rate.
        ''' </summary>
        Public Sub Save()
            DataAccess.Insert(Me, mstrTable)
        End Sub
    End Class

    ''' <summary>
    ''' A list of exchange rates.
    ''' </summary>
    Public Class CurrencyExchangeRates
        Inherits List(Of CurrencyExchangeRate)
    End Class
End Namespace
