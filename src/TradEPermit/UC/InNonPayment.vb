Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' An inward declaration without duty payment (INPDEC).
    ''' </summary>
    Public Class InNonPayment
        Inherits Declaration

        ''' <summary>An empty declaration of the job under the message type, e.g. INPDEC.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            MyBase.New(strJobNumber, strCRNumber, strUserID, strMessageType)
        End Sub
    End Class

    ''' <summary>
    ''' Inward non-payment declarations, as the reports walk them.
    ''' </summary>
    Public Class InNonPayments
        Inherits List(Of InNonPayment)
    End Class
End Namespace
