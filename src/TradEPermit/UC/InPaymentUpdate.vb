Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' An update of an inward payment declaration (IPTUPD): the update part with the declaration it updates.
    ''' </summary>
    Public Class InPaymentUpdate
        Inherits DeclarationUpdate(Of InPayment)

        ''' <summary>The update of the job under the message type, e.g. IPTUPD.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, ByVal strUpdateIndicatorCode As String)
            MyBase.New(New InPayment(strJobNumber, strCRNumber, strUserID, strMessageType))
            ' The fifth value is the indicator code the update holds until it is loaded.
            mobjUpdate.UpdateIndicatorCode = strUpdateIndicatorCode
        End Sub

        ''' <summary>The update part.</summary>
        Public ReadOnly Property InPaymentUpdate As Update
            Get
                Return mobjUpdate
            End Get
        End Property

        ''' <summary>The declaration updated.</summary>
        Public ReadOnly Property InPayment As InPayment
            Get
                Return mobjDeclaration
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Updates of an inward payment declaration, as the reports walk them.
    ''' </summary>
    Public Class InPaymentUpdates
        Inherits List(Of InPaymentUpdate)
    End Class
End Namespace
