''' <summary>
''' Tests AutoGenWhereText, which turns search boxes into an And-joined where text plus numbered
''' SqlParameters. It also covers the overloads that take no parent and read the page from the
''' current request's handler, set up with InRequest. The BaseFun tests check conversion of control
''' text for a column or SqlDbType, including separator removal, DBNull for empty text and ROC
''' dates, plus the DateFormatType switch and the form lookup.
''' </summary>
Public Class WhereTextAndBaseFunTests
    Private Shared Function SearchPage() As Page
        Dim lvPage = NewPage("", "", "")
        ' "ab" with Like_AllIn is expected as the parameter "%ab%". The q3 box expects its
        ' separator stripped to 1000 under ">=". The q4 box sets no operator and is expected as
        ' "=".
        lvPage.Controls(0).Controls.Add(New SearchBox With {.ID = "q1", .WhereText = "Name", .Text = "ab", .WhereOperator = MyEnumTools.EnumSQL.WhereOperatorType.Like_AllIn})
        ' The empty text gives no term, so the numbering goes on with 2 for q3.
        lvPage.Controls(0).Controls.Add(New SearchBox With {.ID = "q2", .WhereText = "Note", .Text = ""})
        lvPage.Controls(0).Controls.Add(New SearchBox With {.ID = "q3", .WhereText = "Age", .Text = "1,000", .DBFieldDataType = "Int",
                                                           .WhereOperator = MyEnumTools.EnumSQL.WhereOperatorType.Large_And_Equal})
        lvPage.Controls(0).Controls.Add(New SearchBox With {.ID = "q4", .WhereText = "Town", .Text = "Tai"})
        Return lvPage
    End Function

    <Fact>
    Public Sub GetWhereTextBuildsNumberedTermsAndSkipsEmptyBoxes()
        Dim lvWhere As String = "", lvParams As New MyDBTools.DBBaseTool.ParameterCollection
        AutoGenWhereText.GetWhereText((SearchPage()), lvWhere, lvParams)
        ' Terms follow page order and each one begins with " And ". The numbers 1 to 3 count only
        ' boxes with text.
        Assert.Equal(" And Name Like @parAtuoParam1 And Age >= @parAtuoParam2 And Town = @parAtuoParam3", lvWhere)
        Assert.Equal({"@parAtuoParam1=%ab%", "@parAtuoParam2=1000", "@parAtuoParam3=Tai"}, lvParams.Select(Function(p) p.ParameterName & "=" & p.Value))
        ' DBFieldDataType "Int" is expected to type the second parameter as SqlDbType.Int.
        Assert.Equal(SqlDbType.Int, lvParams(1).SqlDbType)
    End Sub

    <Fact>
    Public Sub OverloadsWithNoParentReadTheCurrentRequestsPage()
        Dim lvWhere As String = "", lvParams As New MyDBTools.DBBaseTool.ParameterCollection
        Dim lvPerson As Object = New Person
        Dim lvPage = SearchPage()
        Fill(lvPage, "Ann", "7", "")
        InRequest(lvPage, Sub()
                              AutoGenWhereText.GetWhereText(lvWhere, lvParams)
                              ' Passing Nothing as the parent makes the call use the page from
                              ' HttpContext, which works here only because InRequest set it.
                              CollectByEntity.SingleData.CollectData(Nothing, lvPerson)
                          End Sub)
        ' The request's page yields the same three terms as passing the page directly.
        Assert.Equal(3, lvParams.Count)
        Assert.Equal({"Ann", 7}, {lvPerson.Name, lvPerson.Age})
    End Sub

    <Fact>
    Public Sub SavingStripsSeparatorsAndTurnsEmptyTextIntoDBNull()
        Dim lvDT = NewTable()
        lvDT.Columns.Add("Amount", GetType(Decimal))
        ' The comma is stripped, giving 1234.5. Text of only "," leaves nothing and becomes
        ' DBNull, as empty text does for a String column.
        Assert.Equal(1234.5, BaseFun.GetObjValByColDataType(lvDT.Columns("Amount"), "1,234.5"))
        Assert.Equal(DBNull.Value, BaseFun.GetObjValByColDataType(lvDT.Columns("Amount"), ","))
        Assert.Equal(DBNull.Value, BaseFun.GetObjValByColDataType(lvDT.Columns("Name"), ""))
        ' For a Date column the result is Western date text, not a Date value.
        Assert.Equal("2015/04/27", BaseFun.GetObjValByColDataType(lvDT.Columns("Born"), "104/04/27"))
    End Sub

    <Fact>
    Public Sub DisplayFollowsTheDateFormatTypeSetting()
        Dim lvBorn = NewTable().Columns("Born")
        ' With no DateFormatType setting, a date is shown as ROC text; with "2" it is shown as
        ' 2015/04/27.
        Assert.Equal("104/04/27", BaseFun.SetObjValByColDataType(lvBorn, #4/27/2015#))
        WithDateFormatType("2", Sub()
                                    Assert.Equal("2015/04/27", BaseFun.SetObjValByColDataType(lvBorn, #4/27/2015#))
                                    ' ROC input to SqlDbType.Date is expected as Western text
                                    ' while the setting is "2".
                                    Assert.Equal("2015/04/27", BaseFun.GetObjValByDataType(SqlDbType.Date, "104/04/27"))
                                End Sub)
    End Sub

    <Fact>
    Public Sub GetPageHtmlFormObjFindsThePagesForm()
        Dim lvPage As New Page, lvForm As New HtmlForm
        ' A LiteralControl comes first, so the form is not the page's first child. Passing the
        ' form itself is expected to return that same form.
        lvPage.Controls.Add(New LiteralControl("<html>"))
        lvPage.Controls.Add(lvForm)
        Assert.Same(lvForm, BaseFun.GetPageHtmlFormObj(lvPage))
        Assert.Same(lvForm, BaseFun.GetPageHtmlFormObj(lvForm))
    End Sub
End Class
