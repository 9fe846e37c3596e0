Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' A declaration for a certificate of origin (COODEC).
    ''' </summary>
    Public Class CertificateOfOrigin
        Inherits Declaration

        ''' <summary>An empty declaration of the job under the message type, e.g. COODEC.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            MyBase.New(strJobNumber, strCRNumber, strUserID, strMessageType)
        End Sub
    End Class

    ''' <summary>
    ''' Certificate of origin declarations, as the reports walk them.
    ''' </summary>
    Public Class CertificateOfOrigins
        Inherits List(Of CertificateOfOrigin)
    End Class
End Namespace
