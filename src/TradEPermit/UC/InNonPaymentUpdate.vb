Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' An update of an inward non-payment declaration (INPUPD): the update part with the declaration it updates.
    ''' </summary>
    Public Class InNonPaymentUpdate
        Inherits DeclarationUpdate(Of InNonPayment)

        ''' <summary>The update of the job under the message type, e.g. INPUPD.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            MyBase.New(New InNonPayment(strJobNumber, strCRNumber, strUserID, strMessageType))
        End Sub

        ''' <summary>The update part.</summary>
        Public ReadOnly Property InNonPaymentUpdate As Update
            Get
                Return mobjUpdate
            End Get
        End Property

        ''' <summary>The declaration updated.</summary>
        Public ReadOnly Property InNonPayment As InNonPayment
            Get
                Return mobjDeclaration
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Updates of an inward non-payment declaration, as the reports walk them.
    ''' </summary>
    Public Class InNonPaymentUpdates
        Inherits List(Of InNonPaymentUpdate)
    End Class
End Namespace
