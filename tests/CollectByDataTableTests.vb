''' <summary>
''' Tests CollectByDataTable, whose test names say controls are found by ID; here every ID is ctl_
''' plus the column name. The tests cover collecting a form into a new row, writing a table back to
''' a form, collecting GridView rows, and filling Repeater items from rows.
''' </summary>
Public Class CollectByDataTableTests
    <Fact>
    Public Sub CollectDataTakesControlsByID()
        Dim lvDT = NewTable()
        CollectByDataTable.SingleData.CollectData((NewPage("Ann", "1,234", "104/04/27")), lvDT)
        Assert.Equal({"Ann", 1234, #4/27/2015#}, lvDT.Rows(0).ItemArray)
    End Sub

    <Fact>
    Public Sub SetDataToCtrlFillsControlsByIDFromTheFirstRow()
        Dim lvPage = NewPage("", "", "")
        ' Two rows are given, but the form is expected to show only the first; Bob is ignored.
        CollectByDataTable.SingleData.SetDataToCtrl((lvPage), NewTable({"Ann", 1234, #4/27/2015#}, {"Bob", 2, DBNull.Value}))
        Assert.Equal({"Ann", "1,234", "104/04/27"}, {Text(lvPage, "Name"), Text(lvPage, "Age"), Text(lvPage, "Born")})
    End Sub

    <Fact>
    Public Sub MultipleCollectDataTakesGridRowsWithNoDeleteBox()
        Dim lvGrid = NewGrid(Of GridView)(2), lvDT = NewTable()
        Fill(lvGrid.Rows(0), "Ann", "1")
        Fill(lvGrid.Rows(1), "Bob", "2")
        CollectByDataTable.MultipleData.CollectData(lvGrid, lvDT)
        Assert.Equal({"Ann", "Bob"}, Names(lvDT))
    End Sub

    <Fact>
    Public Sub SetDataToGridCtrlFillsRepeaterItemsByID()
        Dim lvRepeater = NewGrid(Of Repeater)(2)
        CollectByDataTable.MultipleData.SetDataToGridCtrl(lvRepeater, NewTable({"Ann", 1, DBNull.Value}, {"Bob", 2, DBNull.Value}))
        Assert.Equal({"Ann", "Bob"}, {Text(lvRepeater.Items(0), "Name"), Text(lvRepeater.Items(1), "Name")})
    End Sub
End Class
