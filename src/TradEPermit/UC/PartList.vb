Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The rows of a declaration's part that has many, in order of their sequence number.
    ''' </summary>
    Public MustInherit Class PartList(Of T As {DeclarationPart, New})
        Inherits List(Of T)

        ''' <summary>The table of the rows.</summary>
        Protected MustOverride ReadOnly Property TableName As String

        ''' <summary>The column the rows are loaded in the order of.</summary>
        Protected Overridable ReadOnly Property OrderBy As String
            Get
                Return "Sequence_Number"
            End Get
        End Property

        ''' <summary>The column and value pairs of the job's rows in the table.</summary>
        Protected Overridable Function KeyPairs(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String) As Object()
            Return New Object() {"Job_Number", strJobNumber, "CR_Number", strCRNumber, "User_ID", strUserID}
        End Function

        ''' <summary>Replaces the list by the job's rows.</summary>
        Public Overridable Sub LoadRecord(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            Clear()
            AddRange(DataAccess.LoadAll(Of T)(TableName, OrderBy, KeyPairs(strJobNumber, strCRNumber, strUserID)))
        End Sub

        ''' <summary>Replaces the job's rows by the list, each item keyed by the job.</summary>
        Public Overridable Sub Save(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            DataAccess.Delete(TableName, KeyPairs(strJobNumber, strCRNumber, strUserID))
            For Each objItem As T In Me
                objItem.JobNumber = strJobNumber
                objItem.CRNumber = strCRNumber
                objItem.UserID = strUserID
                DataAccess.Insert(objItem, TableName)
            Next
        End Sub
    End Class
End Namespace
