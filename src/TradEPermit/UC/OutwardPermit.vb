Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The permit of an outward declaration (OUTPMT).
    ''' </summary>
    Public Class OutwardPermit
        Inherits DeclarationPermit(Of Outward)

        ''' <summary>An empty permit under OUTPMT, to be loaded.</summary>
        Public Sub New()
            Me.New("", "", "", "OUTPMT")
        End Sub

        ''' <summary>An empty permit of the job under OUTPMT.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            Me.New(strJobNumber, strCRNumber, strUserID, "OUTPMT")
        End Sub

        ''' <summary>An empty permit of the job under the message type.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            MyBase.New(New Outward(strJobNumber, strCRNumber, strUserID, strMessageType))
        End Sub

        ''' <summary>The approved declaration.</summary>
        Public ReadOnly Property Outward As Outward
            Get
                Return mobjDeclaration
            End Get
        End Property
    End Class

    ''' <summary>
    ''' OutwardPermits, as the reports walk them.
    ''' </summary>
    Public Class OutwardPermits
        Inherits List(Of OutwardPermit)
    End Class
End Namespace
