''' <summary>
''' Tests CollectByEntity, which moves values between bound controls and object properties. The
''' tests cover collecting into one Person with conversion by property type, writing a Person to the
''' form and clearing it, taking one copy of a template Person per DataGrid or Repeater item, and
''' filling GridView rows from a list of objects.
''' </summary>
Public Class CollectByEntityTests
    <Fact>
    Public Sub CollectDataSetsPropertiesOfEachType()
        Dim lvPerson As Object = New Person
        CollectByEntity.SingleData.CollectData((NewPage("Ann", "1,234", "104/04/27")), lvPerson)
        ' Age is an Integer and Born a Date, so "1,234" and the ROC text must be converted
        ' according to each property's type.
        Assert.Equal({"Ann", 1234, #4/27/2015#}, {lvPerson.Name, lvPerson.Age, lvPerson.Born})
    End Sub

    <Fact>
    Public Sub SetDataToCtrlFillsAndClearCtrlDataEmptiesTheForm()
        Dim lvPage = NewPage("", "", "")
        CollectByEntity.SingleData.SetDataToCtrl((lvPage), New Person With {.Name = "Ann", .Age = 1234, .Born = #4/27/2015#})
        Assert.Equal({"Ann", "1,234", "104/04/27"}, {Text(lvPage, "Name"), Text(lvPage, "Age"), Text(lvPage, "Born")})
        ' Clearing with a fresh Person is expected to empty Name and Born; Age is not checked.
        CollectByEntity.SingleData.ClearCtrlData((lvPage), New Person)
        Assert.Equal({"", ""}, {Text(lvPage, "Name"), Text(lvPage, "Born")})
    End Sub

    <Fact>
    Public Sub MultipleCollectDataGivesOneCopyPerRow()
        Dim lvGrid = NewGrid(Of DataGrid)(2), lvRepeater = NewGrid(Of Repeater)(2)
        Fill(lvGrid.Items(0), "Dan", "1")
        ' An empty Age is expected to come back as 0, the default of Integer, for both grid kinds.
        Fill(lvGrid.Items(1), "Eve", "")
        Fill(lvRepeater.Items(0), "Dan", "1")
        Fill(lvRepeater.Items(1), "Eve", "")
        Assert.Equal({"Dan 1", "Eve 0"}, CollectByEntity.MultipleData.CollectData(lvGrid, New Person).Select(Function(p) p.Name & " " & p.Age))
        Assert.Equal({"Dan 1", "Eve 0"}, CollectByEntity.MultipleData.CollectData(lvRepeater, New Person).Select(Function(p) p.Name & " " & p.Age))
    End Sub

    <Fact>
    Public Sub SetDataToGridCtrlFillsRowsFromTheList()
        Dim lvGrid = NewGrid(Of GridView)(2)
        ' List items map to grid rows in order: item 0 to row 0, item 1 to row 1.
        CollectByEntity.MultipleData.SetDataToGridCtrl(lvGrid, New List(Of Object) From {New Person With {.Name = "Ann"}, New Person With {.Name = "Bob"}})
        Assert.Equal({"Ann", "Bob"}, {Text(lvGrid.Rows(0), "Name"), Text(lvGrid.Rows(1), "Name")})
    End Sub
End Class
