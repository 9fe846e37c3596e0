Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' A transhipment or movement declaration (TNPDEC).
    ''' </summary>
    Public Class TranshipmentMovement
        Inherits Declaration

        ''' <summary>An empty declaration of the job under the message type, e.g. TNPDEC.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            MyBase.New(strJobNumber, strCRNumber, strUserID, strMessageType)
        End Sub
    End Class
End Namespace
