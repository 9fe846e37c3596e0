Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' An update of an outward declaration (OUTUPD): the update part with the declaration it updates.
    ''' </summary>
    Public Class OutwardUpdate
        Inherits DeclarationUpdate(Of Outward)

        ''' <summary>The update of the job under the message type, e.g. OUTUPD.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            MyBase.New(New Outward(strJobNumber, strCRNumber, strUserID, strMessageType))
        End Sub

        ''' <summary>The update part.</summary>
        Public ReadOnly Property OutwardUpdate As Update
            Get
                Return mobjUpdate
            End Get
        End Property

        ''' <summary>The declaration updated.</summary>
        Public ReadOnly Property Outward As Outward
            Get
                Return mobjDeclaration
            End Get
        End Property
    End Class
End Namespace
