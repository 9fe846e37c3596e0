Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' An update of a declaration: its Update part (indicator code, permit updated, refund,
    ''' amendment) with the declaration it updates, both of the same job.
    ''' </summary>
    Public MustInherit Class DeclarationUpdate(Of T As Declaration)
        Inherits DeclarationView

        ''' <summary>The declaration updated.</summary>
        Protected ReadOnly mobjDeclaration As T
        ''' <summary>The update part.</summary>
        Protected ReadOnly mobjUpdate As Update

        ''' <summary>The update of the job with the declaration given.</summary>
        Protected Sub New(ByVal objDeclaration As T)
            mobjDeclaration = objDeclaration
            mobjUpdate = New Update(objDeclaration.Header.JobNumber, objDeclaration.Header.CRNumber, objDeclaration.Header.UserID, False)
        End Sub

        ''' <summary>The declaration updated.</summary>
        Protected Overrides ReadOnly Property Declared As Declaration
            Get
                Return mobjDeclaration
            End Get
        End Property

        ''' <summary>The number of the permit updated.</summary>
        Public Overrides ReadOnly Property HeaderPermitNumber As String
            Get
                Return mobjUpdate.UpdatePermitNumber
            End Get
        End Property

        ''' <summary>Loads the update part and the declaration of the job under the message type.</summary>
        Public Sub LoadRecord(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            mobjUpdate.LoadRecord(strJobNumber, strCRNumber, strUserID)
            mobjDeclaration.LoadRecord(strJobNumber, strCRNumber, strUserID, strMessageType)
        End Sub
    End Class
End Namespace
