Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The amendment an update makes to a permit.
    ''' </summary>
    Public Class Amendment
        Inherits DeclarationPart

        ''' <summary>The number of amended fields.</summary>
        Public Property NumberOfAmendedFields As Integer
        ''' <summary>True when the permit's validity is extended.</summary>
        Public Property PermitValidityExtensionIndicator As Boolean
        ''' <summary>The amendment reasons.</summary>
        Public Property AmendmentReasonsS As New AmendmentReasonsS("AME")
        ''' <summary>The extension reasons.</summary>
        Public Property ExtensionReasonsS As New AmendmentReasonsS("EXT")
        ''' <summary>The summary code information of the updates.</summary>
        Public Property SCUpdateInformations As New UpdatePermitSCInformations

        ''' <summary>The table of the part.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_amendment"
            End Get
        End Property

        ''' <summary>Loads the amendment with its reasons and summary code information.</summary>
        Public Overrides Function LoadRecord() As Boolean
            AmendmentReasonsS.LoadRecord(JobNumber, CRNumber, UserID)
            ExtensionReasonsS.LoadRecord(JobNumber, CRNumber, UserID)
            SCUpdateInformations.LoadRecord(JobNumber, CRNumber, UserID)
            Return MyBase.LoadRecord()
        End Function

        ''' <summary>Saves the amendment with its reasons and summary code information.</summary>
        Public Overrides Sub Update()
            MyBase.Update()
            AmendmentReasonsS.Save(JobNumber, CRNumber, UserID)
            ExtensionReasonsS.Save(JobNumber, CRNumber, UserID)
            SCUpdateInformations.Save(JobNumber, CRNumber, UserID)
        End Sub
    End Class
End Namespace
