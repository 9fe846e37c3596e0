Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' An update of a transhipment or movement declaration (TNPUPD): the update part with the declaration it updates.
    ''' </summary>
    Public Class TranshipmentMovementUpdate
        Inherits DeclarationUpdate(Of TranshipmentMovement)

        ''' <summary>The update of the job under the message type, e.g. TNPUPD.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            MyBase.New(New TranshipmentMovement(strJobNumber, strCRNumber, strUserID, strMessageType))
        End Sub

        ''' <summary>The update part.</summary>
        Public ReadOnly Property TranshipmentMovementUpdate As Update
            Get
                Return mobjUpdate
            End Get
        End Property

        ''' <summary>The declaration updated.</summary>
        Public ReadOnly Property TranshipmentMovement As TranshipmentMovement
            Get
                Return mobjDeclaration
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Updates of a transhipment or movement declaration, as the reports walk them.
    ''' </summary>
    Public Class TranshipmentMovementUpdates
        Inherits List(Of TranshipmentMovementUpdate)
    End Class
End Namespace
