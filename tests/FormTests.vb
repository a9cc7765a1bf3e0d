Public Class FormTests
    Private Shared Function Bound(parField As String, parText As String) As TextBox
        Dim lvBox As New TextBox With {.ID = "txt" & parField, .Text = parText}
        lvBox.Attributes("DBFieldName") = parField
        Return lvBox
    End Function

    <Fact>
    Public Sub CollectByAttributesAddsOneRowFromTheForm()
        Dim lvPage As New Page, lvForm As New HtmlForm
        lvPage.Controls.Add(lvForm)
        lvForm.Controls.Add(Bound("Name", "Ann"))
        lvForm.Controls.Add(Bound("Age", "1,234"))
        Dim lvDT As New DataTable
        lvDT.Columns.Add("Name", GetType(String))
        lvDT.Columns.Add("Age", GetType(Integer))
        CollectByAttributes.SingleData.CollectData((lvPage), lvDT)
        Assert.Equal(1, lvDT.Rows.Count)
        Assert.Equal("Ann", lvDT.Rows(0)("Name"))
        Assert.Equal(1234, lvDT.Rows(0)("Age"))
    End Sub
End Class
