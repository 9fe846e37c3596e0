Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The permit of an update of an inward payment declaration (IPTUPT).
    ''' </summary>
    Public Class InPaymentUpdatePermit
        Inherits DeclarationPermit(Of InPayment)

        ''' <summary>An empty permit under IPTUPT, to be loaded.</summary>
        Public Sub New()
            Me.New("", "", "", "IPTUPT")
        End Sub

        ''' <summary>An empty permit of the job under IPTUPT.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            Me.New(strJobNumber, strCRNumber, strUserID, "IPTUPT")
        End Sub

        ''' <summary>An empty permit of the job under the message type.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            MyBase.New(New InPayment(strJobNumber, strCRNumber, strUserID, strMessageType))
            mobjUpdate = New Update(strJobNumber, strCRNumber, strUserID, False)
        End Sub

        ''' <summary>The update part.</summary>
        Public Property UpdateInPayment As Update
            Get
                Return mobjUpdate
            End Get
            Set(ByVal value As Update)
                mobjUpdate = value
            End Set
        End Property

        ''' <summary>The indicator code of the update part.</summary>
        Public ReadOnly Property UpdateUpdateIndicator As String
            Get
                Return mobjUpdate.UpdateIndicatorCode
            End Get
        End Property

        ''' <summary>The approved declaration.</summary>
        Public ReadOnly Property InPayment As InPayment
            Get
                Return mobjDeclaration
            End Get
        End Property
    End Class

    ''' <summary>
    ''' InPaymentUpdatePermits, as the reports walk them.
    ''' </summary>
    Public Class InPaymentUpdatePermits
        Inherits List(Of InPaymentUpdatePermit)
    End Class
End Namespace
