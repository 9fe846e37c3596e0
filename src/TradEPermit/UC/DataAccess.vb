Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports CalnoRix.Utilities

Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The shared data access of the model classes. It opens the database that CalnoRixRegReader
    ''' names, takes every value as a parameter, and loads or saves a record's values by the names of
    ''' its properties: the property JobNumber is the column Job_Number, CRNumber is CR_Number,
    ''' PartyName1 is Party_Name_1. Properties of other classes (a record's parts) are not columns.
    ''' </summary>
    Public NotInheritable Class DataAccess

        ''' <summary>
        ''' Opens the database of the settings: SQLEXPRESS through SqlClient, else SQLite.
        ''' </summary>
        Public Shared Function OpenConnection() As DbConnection
            Dim strDBType As String = CalnoRixRegReader.getDatabaseType()
            Dim objConnection As DbConnection
            If strDBType = "SQLEXPRESS" Then
                objConnection = New SqlConnection(CalnoRixRegReader.getConnString(strDBType, ""))
            Else
                objConnection = New SQLiteConnection(CalnoRixRegReader.getConnString(strDBType, ""))
            End If
            objConnection.Open()
            Return objConnection
        End Function

        ''' <summary>
        ''' A command with its parameters, given as name and value pairs (the name without @).
        ''' </summary>
        Private Shared Function newCommand(ByVal objConnection As DbConnection, ByVal strSQL As String, ByVal objPairs() As Object) As DbCommand
            Dim objCommand As DbCommand = objConnection.CreateCommand()
            objCommand.CommandText = strSQL
            For intIndex As Integer = 0 To objPairs.Length - 2 Step 2
                Dim objParameter As DbParameter = objCommand.CreateParameter()
                objParameter.ParameterName = "@" & CStr(objPairs(intIndex))
                If objPairs(intIndex + 1) Is Nothing Then
                    objParameter.Value = DBNull.Value
                ElseIf TypeOf objParameter Is SqlParameter AndAlso TypeOf objPairs(intIndex + 1) Is Date AndAlso CDate(objPairs(intIndex + 1)) < SqlTypes.SqlDateTime.MinValue.Value Then
                    ' SQL Server keeps no date before 1753 (an unset Date.MinValue): NULL, which
                    ' Fill leaves at the property's unset value.
                    objParameter.Value = DBNull.Value
                Else
                    objParameter.Value = objPairs(intIndex + 1)
                End If
                objCommand.Parameters.Add(objParameter)
            Next
            Return objCommand
        End Function

        ''' <summary>
        ''' Runs a statement with its parameters and returns the rows it changed.
        ''' </summary>
        Public Shared Function Execute(ByVal strSQL As String, ByVal ParamArray objPairs() As Object) As Integer
            Using objConnection As DbConnection = OpenConnection()
                Using objCommand As DbCommand = newCommand(objConnection, strSQL, objPairs)
                    Return objCommand.ExecuteNonQuery()
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Runs a query with its parameters and returns its rows.
        ''' </summary>
        Public Shared Function Query(ByVal strSQL As String, ByVal ParamArray objPairs() As Object) As DataTable
            Dim dtResult As New DataTable
            Using objConnection As DbConnection = OpenConnection()
                Using objCommand As DbCommand = newCommand(objConnection, strSQL, objPairs)
                    Using objReader As DbDataReader = objCommand.ExecuteReader()
                        dtResult.Load(objReader)
                    End Using
                End Using
            End Using
            Return dtResult
        End Function

        ''' <summary>
        ''' The column of a property: JobNumber gives Job_Number, CRNumber CR_Number, Name1 Name_1.
        ''' </summary>
        Public Shared Function ColumnName(ByVal strPropertyName As String) As String
            Return Regex.Replace(strPropertyName, "(?<=[a-z])(?=[A-Z0-9])|(?<=[A-Z])(?=[A-Z][a-z])|(?<=[0-9])(?=[A-Za-z])", "_")
        End Function

        ''' <summary>
        ''' The properties of a record that are columns: those of plain value types and strings.
        ''' </summary>
        Private Shared Function columnProperties(ByVal objType As Type) As List(Of PropertyInfo)
            Dim lstProperties As New List(Of PropertyInfo)
            For Each objProperty As PropertyInfo In objType.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
                If objProperty.CanRead AndAlso objProperty.CanWrite AndAlso objProperty.GetIndexParameters().Length = 0 AndAlso
                   (objProperty.PropertyType.IsPrimitive OrElse objProperty.PropertyType Is GetType(String) OrElse
                    objProperty.PropertyType Is GetType(Date) OrElse objProperty.PropertyType Is GetType(Decimal)) Then
                    lstProperties.Add(objProperty)
                End If
            Next
            Return lstProperties
        End Function

        ''' <summary>
        ''' The column and value pairs of the given key properties of a record.
        ''' </summary>
        Private Shared Function keyPairs(ByVal objRecord As Object, ByVal strKeyProperties() As String) As Object()
            Dim lstPairs As New List(Of Object)
            For Each strKey As String In strKeyProperties
                lstPairs.Add(ColumnName(strKey))
                lstPairs.Add(objRecord.GetType().GetProperty(strKey).GetValue(objRecord, Nothing))
            Next
            Return lstPairs.ToArray()
        End Function

        ''' <summary>
        ''' The WHERE clause of column and value pairs, each column matched to its parameter.
        ''' </summary>
        Friend Shared Function WhereClause(ByVal objPairs() As Object) As String
            Dim strWhere As String = ""
            For intIndex As Integer = 0 To objPairs.Length - 2 Step 2
                strWhere = strWhere & IIf(strWhere = "", " WHERE ", " AND ").ToString() & CStr(objPairs(intIndex)) & " = @" & CStr(objPairs(intIndex))
            Next
            Return strWhere
        End Function

        ''' <summary>
        ''' Sets a record's column properties from a row; a NULL leaves a string empty and any other
        ''' value as it is.
        ''' </summary>
        Public Shared Sub Fill(ByVal objRecord As Object, ByVal rowRecord As DataRow)
            For Each objProperty As PropertyInfo In columnProperties(objRecord.GetType())
                Dim strColumn As String = ColumnName(objProperty.Name)
                If rowRecord.Table.Columns.Contains(strColumn) Then
                    Dim objValue As Object = rowRecord(strColumn)
                    If objValue Is DBNull.Value Then
                        If objProperty.PropertyType Is GetType(String) Then objProperty.SetValue(objRecord, "", Nothing)
                    Else
                        objProperty.SetValue(objRecord, Convert.ChangeType(objValue, objProperty.PropertyType, Globalization.CultureInfo.InvariantCulture), Nothing)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Loads the record whose key properties hold the values they hold now; returns False, the
        ''' record unchanged, when the table has no such row.
        ''' </summary>
        Public Shared Function Load(ByVal objRecord As Object, ByVal strTable As String, ByVal ParamArray strKeyProperties() As String) As Boolean
            Dim objPairs() As Object = keyPairs(objRecord, strKeyProperties)
            Dim dtRecord As DataTable = Query("SELECT * FROM " & strTable & WhereClause(objPairs), objPairs)
            If dtRecord.Rows.Count = 0 Then Return False
            Fill(objRecord, dtRecord.Rows(0))
            Return True
        End Function

        ''' <summary>
        ''' Loads every row with the given column values (name and value pairs), in the given order,
        ''' as new records.
        ''' </summary>
        Public Shared Function LoadAll(Of T As New)(ByVal strTable As String, ByVal strOrderBy As String, ByVal ParamArray objPairs() As Object) As List(Of T)
            Dim strWhere As String = WhereClause(objPairs)
            If strOrderBy <> "" Then strWhere = strWhere & " ORDER BY " & strOrderBy
            Dim lstRecords As New List(Of T)
            For Each rowRecord As DataRow In Query("SELECT * FROM " & strTable & strWhere, objPairs).Rows
                Dim objRecord As New T
                Fill(objRecord, rowRecord)
                lstRecords.Add(objRecord)
            Next
            Return lstRecords
        End Function

        ''' <summary>
        ''' Inserts a record's column properties as a new row.
        ''' </summary>
        Public Shared Sub Insert(ByVal objRecord As Object, ByVal strTable As String)
            Dim lstPairs As New List(Of Object)
            Dim strColumns As String = ""
            Dim strValues As String = ""
            For Each objProperty As PropertyInfo In columnProperties(objRecord.GetType())
                Dim strColumn As String = ColumnName(objProperty.Name)
                strColumns = strColumns & IIf(strColumns = "", "", ", ").ToString() & strColumn
                strValues = strValues & IIf(strValues = "", "@", ", @").ToString() & strColumn
                lstPairs.Add(strColumn)
                lstPairs.Add(objProperty.GetValue(objRecord, Nothing))
            Next
            Execute("INSERT INTO " & strTable & " (" & strColumns & ") VALUES (" & strValues & ")", lstPairs.ToArray())
        End Sub

        ''' <summary>
        ''' Deletes the rows with the given column values (name and value pairs).
        ''' </summary>
        Public Shared Function Delete(ByVal strTable As String, ByVal ParamArray objPairs() As Object) As Integer
            Return Execute("DELETE FROM " & strTable & WhereClause(objPairs), objPairs)
        End Function

        ''' <summary>
        ''' Saves a record: the row with the record's key values is replaced by its values now.
        ''' </summary>
        Public Shared Sub Save(ByVal objRecord As Object, ByVal strTable As String, ByVal ParamArray strKeyProperties() As String)
            Delete(strTable, keyPairs(objRecord, strKeyProperties))
            Insert(objRecord, strTable)
        End Sub
    End Class
End Namespace
