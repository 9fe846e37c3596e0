Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The permit of an inward payment declaration (IPTPMT).
    ''' </summary>
    Public Class InPaymentPermit
        Inherits DeclarationPermit(Of InPayment)

        ''' <summary>An empty permit under IPTPMT, to be loaded.</summary>
        Public Sub New()
            Me.New("", "", "", "IPTPMT")
        End Sub

        ''' <summary>An empty permit of the job under IPTPMT.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            Me.New(strJobNumber, strCRNumber, strUserID, "IPTPMT")
        End Sub

        ''' <summary>An empty permit of the job under the message type.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            MyBase.New(New InPayment(strJobNumber, strCRNumber, strUserID, strMessageType))
        End Sub

        ''' <summary>The approved declaration.</summary>
        Public ReadOnly Property InPayment As InPayment
            Get
                Return mobjDeclaration
            End Get
        End Property
    End Class

    ''' <summary>
    ''' InPaymentPermits, as the reports walk them.
    ''' </summary>
    Public Class InPaymentPermits
        Inherits List(Of InPaymentPermit)
    End Class
End Namespace
