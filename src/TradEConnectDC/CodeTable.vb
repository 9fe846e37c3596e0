Imports System.Reflection
Imports TradEPermit.UC

Namespace Global.TradEConnectDC
    ''' <summary>
    ''' Reads and writes the records of the master code tables as structures, through DataAccess
    ''' (a structure's members are properties named after the table's columns).
    ''' </summary>
    Friend NotInheritable Class CodeTable

        ''' <summary>
        ''' The first row with the given column values (name and value pairs) as a structure; a
        ''' structure with every member unset (strings Nothing) when there is none. A NULL column
        ''' leaves its member unset. The structure is set through a ValueType box, because Visual
        ''' Basic copies a boxed structure whenever it passes on an Object (as DataAccess.Fill does).
        ''' </summary>
        Friend Shared Function Load(Of T As Structure)(ByVal strTable As String, ByVal ParamArray objPairs() As Object) As T
            Dim objRecord As ValueType = New T
            Dim dtRecord As DataTable = DataAccess.Query("SELECT * FROM " & strTable & DataAccess.WhereClause(objPairs), objPairs)
            If dtRecord.Rows.Count > 0 Then
                For Each objProperty As PropertyInfo In GetType(T).GetProperties()
                    Dim objValue As Object = dtRecord.Rows(0)(DataAccess.ColumnName(objProperty.Name))
                    If objValue IsNot DBNull.Value Then objProperty.SetValue(objRecord, Convert.ChangeType(objValue, objProperty.PropertyType, Globalization.CultureInfo.InvariantCulture), Nothing)
                Next
            End If
            Return DirectCast(objRecord, T)
        End Function

        ''' <summary>
        ''' Replaces the rows with the given column values (name and value pairs) by the record.
        ''' </summary>
        Friend Shared Sub Replace(ByVal objRecord As Object, ByVal strTable As String, ByVal ParamArray objPairs() As Object)
            DataAccess.Delete(strTable, objPairs)
            DataAccess.Insert(objRecord, strTable)
        End Sub
    End Class
End Namespace
