''' <summary>
''' Checks that RemoveDuplicatePermit keeps only the first row for each Permit_Number, with DBNull
''' cells treated as one shared value, and hands back the same DataTable it was given.
''' </summary>
Public Class RemoveDuplicatePermitTests
    ''' <summary>
    ''' The first row of each value stays, and DBNull cells count as one value.
    ''' </summary>
    <Fact>
    Public Sub KeepsFirstRowOfEachValue()
        Dim dtPermits As New DataTable
        dtPermits.Columns.Add("Permit_Number", GetType(String))
        dtPermits.Columns.Add("Row_Order", GetType(Integer))
        dtPermits.Rows.Add("P1", 1)
        dtPermits.Rows.Add(DBNull.Value, 2)
        dtPermits.Rows.Add("P1", 3)
        dtPermits.Rows.Add("P2", 4)
        dtPermits.Rows.Add(DBNull.Value, 5)

        Dim dtResult As DataTable = CreateXML.NewTradeNetResponseXML.RemoveDuplicatePermit(dtPermits, "Permit_Number")

        Assert.Same(dtPermits, dtResult)
        Dim lstOrder As New List(Of Integer)
        For Each rowItem As DataRow In dtResult.Rows
            lstOrder.Add(CInt(rowItem("Row_Order")))
        Next
        ' Rows 1 and 2 are the first P1 and the first DBNull, row 3 repeats P1, row 4 is the first
        ' P2, and row 5 repeats DBNull, so only 1, 2 and 4 remain, in their original order.
        Assert.Equal(New Integer() {1, 2, 4}, lstOrder.ToArray())
    End Sub
End Class
