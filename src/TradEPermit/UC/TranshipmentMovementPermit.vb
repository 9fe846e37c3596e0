Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The permit of a transhipment or movement declaration (TNPPMT).
    ''' </summary>
    Public Class TranshipmentMovementPermit
        Inherits DeclarationPermit(Of TranshipmentMovement)

        ''' <summary>An empty permit under TNPPMT, to be loaded.</summary>
        Public Sub New()
            Me.New("", "", "", "TNPPMT")
        End Sub

        ''' <summary>An empty permit of the job under TNPPMT.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            Me.New(strJobNumber, strCRNumber, strUserID, "TNPPMT")
        End Sub

        ''' <summary>An empty permit of the job under the message type.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            MyBase.New(New TranshipmentMovement(strJobNumber, strCRNumber, strUserID, strMessageType))
        End Sub

        ''' <summary>The approved declaration.</summary>
        Public ReadOnly Property TranshipmentMovement As TranshipmentMovement
            Get
                Return mobjDeclaration
            End Get
        End Property
    End Class

    ''' <summary>
    ''' TranshipmentMovementPermits, as the reports walk them.
    ''' </summary>
    Public Class TranshipmentMovementPermits
        Inherits List(Of TranshipmentMovementPermit)
    End Class
End Namespace
