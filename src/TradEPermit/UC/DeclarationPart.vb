Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' A part of a declaration stored as one row of its table, keyed by the job number, CR number
    ''' and user ID (and by the further key properties a part names).
    ''' </summary>
    Public MustInherit Class DeclarationPart
        ''' <summary>The job number of the declaration.</summary>
        Public Property JobNumber As String = ""
        ''' <summary>The CR number of the declaring company.</summary>
        Public Property CRNumber As String = ""
        ''' <summary>The user ID of the declaration.</summary>
        Public Property UserID As String = ""

        ''' <summary>The table of the part.</summary>
        Protected MustOverride ReadOnly Property TableName As String

        ''' <summary>The properties that key the part's row.</summary>
        Protected Overridable ReadOnly Property KeyProperties As String()
            Get
                Return New String() {"JobNumber", "CRNumber", "UserID"}
            End Get
        End Property

        ''' <summary>Loads the row of the key values the part holds; False when there is none.</summary>
        Public Overridable Function LoadRecord() As Boolean
            Return DataAccess.Load(Me, TableName, KeyProperties)
        End Function

        ''' <summary>Loads the part of the given job.</summary>
        Public Function LoadRecord(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String) As Boolean
            JobNumber = strJobNumber
            CRNumber = strCRNumber
            UserID = strUserID
            Return LoadRecord()
        End Function

        ''' <summary>Saves the part: its row is replaced by the values it holds now.</summary>
        Public Overridable Sub Update()
            DataAccess.Save(Me, TableName, KeyProperties)
        End Sub
    End Class
End Namespace
