''' <summary>
''' Exercises CollectByAttributes, which pairs controls with columns through their DBFieldName
''' attribute, on pages from NewPage and grids from NewGrid. SingleData tests collect a form into a
''' new table row or a detached DataRow, write a row back as display text, and clear the controls.
''' MultipleData tests collect one row per Repeater, DataGrid or GridView item and write rows back
''' by position. They also check that rows whose delete CheckBox is ticked, or whose boxes are
''' empty, are left out, and include comparable CollectByDataTable and CollectByEntity calls.
''' </summary>
Public Class CollectByAttributesTests
    <Fact>
    Public Sub CollectDataAddsOneRowFromTheForm()
        ' The texts "1,234" and "104/04/27" are expected to arrive as the integer 1234 and the
        ' date 27 April 2015 in the Age and Born columns.
        Dim lvPage = NewPage("Ann", "1,234", "104/04/27")
        ' The CheckBox is added after NewPage, and Checked = True is expected to reach the Integer
        ' Active column as 1.
        Dim lvActive = Bound(Of CheckBox)("Active")
        lvActive.Checked = True
        lvPage.Controls(0).Controls.Add(lvActive)
        Dim lvDT = NewTable()
        lvDT.Columns.Add("Active", GetType(Integer))
        CollectByAttributes.SingleData.CollectData((lvPage), lvDT)
        Assert.Equal({"Ann", 1234, #4/27/2015#, 1}, lvDT.Rows(0).ItemArray)

        ' The DataRow overload fills a row that was never added to the table and reports through
        ' lvFlag; with filled controls the flag is expected to be True.
        Dim lvRow = lvDT.NewRow(), lvFlag As Boolean
        CollectByAttributes.SingleData.CollectData((lvPage), lvRow, lvFlag)
        Assert.True(lvFlag)
        Assert.Equal("Ann", lvRow("Name"))
    End Sub

    <Fact>
    Public Sub CollectDataAddsNoRowWhenNoControlHasAValue()
        Dim lvDT = NewTable()
        ' All three boxes are empty, so no row is expected to be added.
        CollectByAttributes.SingleData.CollectData((NewPage("", "", "")), lvDT)
        Assert.Equal(0, lvDT.Rows.Count)
    End Sub

    <Fact>
    Public Sub SetDataToCtrlFormatsForDisplayOrAddsListItems()
        Dim lvPage = NewPage("", "", "")
        ' This is the reverse direction: 1234 is expected on screen as "1,234" and the date as ROC
        ' text "104/04/27".
        CollectByAttributes.SingleData.SetDataToCtrl((lvPage), NewTable({"Ann", 1234, #4/27/2015#}).Rows(0))
        Assert.Equal({"Ann", "1,234", "104/04/27"}, {Text(lvPage, "Name"), Text(lvPage, "Age"), Text(lvPage, "Born")})

        ' The list is bound to Name like the TextBox, but its ID is changed to lstName so that
        ' Text(lvPage, "Name") still finds the ctl_Name box.
        Dim lvList = Bound(Of DropDownList)("Name")
        lvList.ID = "lstName"
        lvPage.Controls(0).Controls.Add(lvList)
        ' With False as the third argument, the list is expected to gain "Bob" as a new item
        ' rather than a selection, and the TextBox still gets "Bob".
        CollectByAttributes.SingleData.SetDataToCtrl((lvPage), NewTable({"Bob", 5, DBNull.Value}).Rows(0), False)
        Assert.Equal("Bob", lvList.Items(0).Value)
        Assert.Equal("Bob", Text(lvPage, "Name"))
    End Sub

    <Fact>
    Public Sub AnEmptyTableClearsTheBoundControls()
        Dim lvPage = NewPage("Ann", "5", "104/04/27"), lvDT = NewTable()
        ' ClearCtrlData is given an empty table; the boxes are expected to be blanked and no row
        ' added.
        CollectByAttributes.SingleData.ClearCtrlData((lvPage), lvDT)
        Assert.Equal(0, lvDT.Rows.Count)
        Assert.Equal({"", "", ""}, {Text(lvPage, "Name"), Text(lvPage, "Age"), Text(lvPage, "Born")})

        Fill(lvPage, "Ann", "5")
        ' SetDataToCtrl with a table that has no rows is also expected to blank the bound boxes.
        CollectByDataTable.SingleData.SetDataToCtrl((lvPage), NewTable())
        Assert.Equal({"", ""}, {Text(lvPage, "Name"), Text(lvPage, "Age")})
    End Sub

    <Fact>
    Public Sub MultipleCollectDataTakesEachRepeaterItemAndDataGridItem()
        ' Every item holds its own ctl_Name and ctl_Age, which item-level FindControl tells apart.
        ' For a Repeater they sit one level down, inside a table cell.
        Dim lvRepeater = NewGrid(Of Repeater)(2), lvDT = NewTable()
        Fill(lvRepeater.Items(0), "Ann", "1")
        Fill(lvRepeater.Items(1), "Bob", "2")
        CollectByAttributes.MultipleData.CollectData(lvRepeater, lvDT)
        Assert.Equal({"Ann", "Bob"}, Names(lvDT))

        Dim lvGrid = NewGrid(Of DataGrid)(2), lvRow = lvDT.NewRow()
        Fill(lvGrid.Items(1), "Cy", "3")
        ' A single DataGrid item fills one row, and the text "3" becomes the integer 3.
        CollectByAttributes.MultipleData.CollectData(lvGrid.Items(1), lvRow)
        Assert.Equal({"Cy", 3}, {lvRow("Name"), lvRow("Age")})
    End Sub

    <Fact>
    Public Sub GridRowsTickedForDeleteOrLeftEmptyAreSkipped()
        Dim lvGrid = NewGrid(Of GridView)(3), lvDT = NewTable()
        Fill(lvGrid.Rows(0), "Ann", "1")
        Fill(lvGrid.Rows(1), "Bob", "2", parDel:=True)
        ' "Del" names the delete CheckBox. The ticked second row is skipped, and the third row,
        ' never filled, adds nothing either.
        CollectByAttributes.MultipleData.CollectData(lvGrid, lvDT, "Del")
        Assert.Equal({"Ann"}, Names(lvDT))

        Dim lvRepeater = NewGrid(Of Repeater)(2)
        lvDT = NewTable()
        Fill(lvRepeater.Items(0), "Ann", "1", parDel:=True)
        Fill(lvRepeater.Items(1), "Bob", "2")
        CollectByDataTable.MultipleData.CollectData(lvRepeater, lvDT, parDelCBName:="Del")
        Assert.Equal({"Bob"}, Names(lvDT))

        ' The entity version returns one object per kept item, built from the Person passed in.
        Dim lvRows = CollectByEntity.MultipleData.CollectData(lvRepeater, New Person, "Del")
        Assert.Equal({"Bob"}, lvRows.Select(Function(p) p.Name))
    End Sub

    <Fact>
    Public Sub SetDataToGridCtrlFillsRowsByPosition()
        Dim lvGrid = NewGrid(Of GridView)(2)
        ' Table row 0 goes to grid row 0 and row 1 to row 1; Age 1234 is expected as "1,234".
        CollectByAttributes.MultipleData.SetDataToGridCtrl(lvGrid, NewTable({"Ann", 1234, DBNull.Value}, {"Bob", 2, DBNull.Value}))
        Assert.Equal({"Ann", "1,234", "Bob", "2"}, {Text(lvGrid.Rows(0), "Name"), Text(lvGrid.Rows(0), "Age"), Text(lvGrid.Rows(1), "Name"), Text(lvGrid.Rows(1), "Age")})
    End Sub
End Class
