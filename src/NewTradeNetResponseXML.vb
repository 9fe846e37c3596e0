' Strips rows from a DataTable whose value in a named column repeats an earlier row's value,
' keeping each first occurrence.
Imports CalnoRix.Utilities
Imports TradEConnect
Imports System.Collections.Generic
Imports TradEConnect.DAL
Imports TradEConnect.BLL
Imports TradEConnect.DC
Partial Public Class NewTradeNetResponseXML
#Region "Member Variables"
    Private mstrCommunicationDirectory As String = ""
#End Region

#Region "Remove Duplicates"
    Public Shared Function RemoveDuplicatePermit(ByVal dtDuplicate As DataTable, ByVal columnName As String) As DataTable
        Dim uniqueValues As Hashtable = New Hashtable()
        Dim rowToRemove As ArrayList = New ArrayList
        For Each rowItem As DataRow In dtDuplicate.Rows
            If uniqueValues.Contains(rowItem(columnName)) Then
                rowToRemove.Add(rowItem)
            Else
                uniqueValues.Add(rowItem(columnName), String.Empty)
            End If
        Next
        ' Removal waits until the scan ends, because changing Rows inside the For Each would
        ' throw.
        For Each rowItemRemove As DataRow In rowToRemove
            dtDuplicate.Rows.Remove(rowItemRemove)
        Next
        ' Returns the same table, changed in place, not a copy.
        Return dtDuplicate
    End Function
#End Region

End Class
