Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The fee a fee notification charges a job: a row of ttec_ted_fee_message_detail keyed by job
    ''' number, CR number and user ID.
    ''' </summary>
    Public Class FeeMessageDetail
        Inherits DeclarationPart

        ''' <summary>The table of the part.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_fee_message_detail"
            End Get
        End Property

        ''' <summary>The fee amount.</summary>
        Public Property FeeAmount As Decimal
        ''' <summary>The currency of the fee amount.</summary>
        Public Property FeeCurrencyCode As String = ""
        ''' <summary>The fee date; MinDate when unset.</summary>
        Public Property FeeDate As Date = CalnoRix.Utilities.CalnoRixConstant.MinDate
        ''' <summary>The first remark.</summary>
        Public Property FeeRemarks1 As String = ""
        ''' <summary>The second remark.</summary>
        Public Property FeeRemarks2 As String = ""
    End Class
End Namespace
