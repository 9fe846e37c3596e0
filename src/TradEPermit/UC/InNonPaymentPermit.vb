Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The permit of an inward non-payment declaration (INPPMT).
    ''' </summary>
    Public Class InNonPaymentPermit
        Inherits DeclarationPermit(Of InNonPayment)

        ''' <summary>An empty permit under INPPMT, to be loaded.</summary>
        Public Sub New()
            Me.New("", "", "", "INPPMT")
        End Sub

        ''' <summary>An empty permit of the job under INPPMT.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            Me.New(strJobNumber, strCRNumber, strUserID, "INPPMT")
        End Sub

        ''' <summary>An empty permit of the job under the message type.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            MyBase.New(New InNonPayment(strJobNumber, strCRNumber, strUserID, strMessageType))
        End Sub

        ''' <summary>The approved declaration.</summary>
        Public ReadOnly Property InNonPayment As InNonPayment
            Get
                Return mobjDeclaration
            End Get
        End Property
    End Class

    ''' <summary>
    ''' InNonPaymentPermits, as the reports walk them.
    ''' </summary>
    Public Class InNonPaymentPermits
        Inherits List(Of InNonPaymentPermit)
    End Class
End Namespace
