Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' An inward declaration with duty payment (IPTDEC).
    ''' </summary>
    Public Class InPayment
        Inherits Declaration

        ''' <summary>An empty declaration of the job under the message type, e.g. IPTDEC.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            MyBase.New(strJobNumber, strCRNumber, strUserID, strMessageType)
        End Sub
    End Class

    ''' <summary>
    ''' Inward payment declarations, as the reports walk them.
    ''' </summary>
    Public Class InPayments
        Inherits List(Of InPayment)
    End Class
End Namespace
