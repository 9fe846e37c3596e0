Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The permit of an update of a transhipment or movement declaration (TNPUPT).
    ''' </summary>
    Public Class TranshipmentMovementUpdatePermit
        Inherits DeclarationPermit(Of TranshipmentMovement)

        ''' <summary>An empty permit under TNPUPT, to be loaded.</summary>
        Public Sub New()
            Me.New("", "", "", "TNPUPT")
        End Sub

        ''' <summary>An empty permit of the job under TNPUPT.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            Me.New(strJobNumber, strCRNumber, strUserID, "TNPUPT")
        End Sub

        ''' <summary>An empty permit of the job under the message type.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            MyBase.New(New TranshipmentMovement(strJobNumber, strCRNumber, strUserID, strMessageType))
            mobjUpdate = New Update(strJobNumber, strCRNumber, strUserID, False)
        End Sub

        ''' <summary>The update part.</summary>
        Public Property UpdateTranshipmentMovement As Update
            Get
                Return mobjUpdate
            End Get
            Set(ByVal value As Update)
                mobjUpdate = value
            End Set
        End Property

        ''' <summary>The approved declaration.</summary>
        Public ReadOnly Property TranshipmentMovement As TranshipmentMovement
            Get
                Return mobjDeclaration
            End Get
        End Property
    End Class

    ''' <summary>
    ''' TranshipmentMovementUpdatePermits, as the reports walk them.
    ''' </summary>
    Public Class TranshipmentMovementUpdatePermits
        Inherits List(Of TranshipmentMovementUpdatePermit)
    End Class
End Namespace
