Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The permit of an update of an outward declaration (OUTUPT).
    ''' </summary>
    Public Class OutwardUpdatePermit
        Inherits DeclarationPermit(Of Outward)

        ''' <summary>An empty permit under OUTUPT, to be loaded.</summary>
        Public Sub New()
            Me.New("", "", "", "OUTUPT")
        End Sub

        ''' <summary>An empty permit of the job under OUTUPT.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            Me.New(strJobNumber, strCRNumber, strUserID, "OUTUPT")
        End Sub

        ''' <summary>An empty permit of the job under the message type.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            MyBase.New(New Outward(strJobNumber, strCRNumber, strUserID, strMessageType))
            mobjUpdate = New Update(strJobNumber, strCRNumber, strUserID, False)
        End Sub

        ''' <summary>The update part.</summary>
        Public Property UpdateOutward As Update
            Get
                Return mobjUpdate
            End Get
            Set(ByVal value As Update)
                mobjUpdate = value
            End Set
        End Property

        ''' <summary>The approved declaration.</summary>
        Public ReadOnly Property Outward As Outward
            Get
                Return mobjDeclaration
            End Get
        End Property
    End Class

    ''' <summary>
    ''' OutwardUpdatePermits, as the reports walk them.
    ''' </summary>
    Public Class OutwardUpdatePermits
        Inherits List(Of OutwardUpdatePermit)
    End Class
End Namespace
