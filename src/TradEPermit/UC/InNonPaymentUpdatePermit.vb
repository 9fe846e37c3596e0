Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The permit of an update of an inward non-payment declaration (INPUPT).
    ''' </summary>
    Public Class InNonPaymentUpdatePermit
        Inherits DeclarationPermit(Of InNonPayment)

        ''' <summary>An empty permit under INPUPT, to be loaded.</summary>
        Public Sub New()
            Me.New("", "", "", "INPUPT")
        End Sub

        ''' <summary>An empty permit of the job under INPUPT.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            Me.New(strJobNumber, strCRNumber, strUserID, "INPUPT")
        End Sub

        ''' <summary>An empty permit of the job under the message type.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            MyBase.New(New InNonPayment(strJobNumber, strCRNumber, strUserID, strMessageType))
            mobjUpdate = New Update(strJobNumber, strCRNumber, strUserID, False)
        End Sub

        ''' <summary>The update part.</summary>
        Public Property UpdateInNonPayment As Update
            Get
                Return mobjUpdate
            End Get
            Set(ByVal value As Update)
                mobjUpdate = value
            End Set
        End Property

        ''' <summary>The approved declaration.</summary>
        Public ReadOnly Property InNonPayment As InNonPayment
            Get
                Return mobjDeclaration
            End Get
        End Property
    End Class

    ''' <summary>
    ''' InNonPaymentUpdatePermits, as the reports walk them.
    ''' </summary>
    Public Class InNonPaymentUpdatePermits
        Inherits List(Of InNonPaymentUpdatePermit)
    End Class
End Namespace
