' A page built in code as its .aspx would build it, filled in as a user would, then collected.
<Serializable>
Public Class Person
    Public Property Name As String
    Public Property Amount As Decimal
    Public Property Born As Date
End Class

''' <summary>A search box as a page declares it: the field, the operator and the SQL type.</summary>
Public Class SearchBox
    Inherits TextBox
    Public Property WhereText As String
    Public Property WhereOperator As MyEnumTools.EnumSQL.WhereOperatorType
    Public Property DBFieldDataType As String
End Class

Module Program
    ''' <summary>
    ''' Makes a control of type T with ID "ctl_" plus the field name and a DBFieldName attribute
    ''' holding the field name, then adds it to the form. For example, "Amount" gives a TextBox with
    ''' ID ctl_Amount tagged Amount.
    ''' </summary>
    Private Function Bound(Of T As {WebControl, New})(parForm As HtmlForm, parField As String) As T
        Dim lvCtrl As New T With {.ID = "ctl_" & parField}
        lvCtrl.Attributes("DBFieldName") = parField
        parForm.Controls.Add(lvCtrl)
        Return lvCtrl
    End Function

    Sub Main()
        Dim lvPage As New Page, lvForm As New HtmlForm
        lvPage.Controls.Add(lvForm)
        ' The Active control is a CheckBox, so the value it gives is Checked, a Boolean, while its
        ' column below is an Integer.
        Dim lvName = Bound(Of TextBox)(lvForm, "Name"), lvAmount = Bound(Of TextBox)(lvForm, "Amount")
        Dim lvBorn = Bound(Of TextBox)(lvForm, "Born"), lvActive = Bound(Of CheckBox)(lvForm, "Active")
        ' Each search box sets the field, the operator and, for Amount, the SQL type. Its text
        ' becomes one where term printed further down.
        lvForm.Controls.Add(New SearchBox With {.ID = "qName", .WhereText = "Name", .Text = "an",
                                                .WhereOperator = MyEnumTools.EnumSQL.WhereOperatorType.Like_AllIn})
        lvForm.Controls.Add(New SearchBox With {.ID = "qAmount", .WhereText = "Amount", .Text = "1000",
                                                .WhereOperator = MyEnumTools.EnumSQL.WhereOperatorType.Large_And_Equal, .DBFieldDataType = "Money"})
        ' These texts are what a user would type. Amount carries a thousands separator and Born is
        ' ROC-style date text, so collecting has to turn them into a Decimal and a Date.
        lvName.Text = "Ann Lee" : lvAmount.Text = "1,234.5" : lvBorn.Text = "104/04/27" : lvActive.Checked = True

        Dim lvDT As New DataTable
        lvDT.Columns.Add("Name", GetType(String))
        lvDT.Columns.Add("Amount", GetType(Decimal))
        lvDT.Columns.Add("Born", GetType(Date))
        lvDT.Columns.Add("Active", GetType(Integer))
        ' The extra parentheses make VB pass lvPage by value, so the variable cannot be replaced
        ' even if the parameter is ByRef.
        CollectByAttributes.SingleData.CollectData((lvPage), lvDT)
        Dim lvRow = lvDT.Rows(0)
        Console.WriteLine("CollectByAttributes: Name={0}, Amount={1}, Born={2:yyyy-MM-dd}, Active={3}", lvRow("Name"), lvRow("Amount"), lvRow("Born"), lvRow("Active"))

        ' Clone copies the columns but no rows, so this collection fills an empty table. The form
        ' is passed here instead of the page.
        Dim lvByID = lvDT.Clone()
        CollectByDataTable.SingleData.CollectData(lvForm, lvByID)
        Console.WriteLine("CollectByDataTable: Name={0}, Amount={1}, Born={2:yyyy-MM-dd}", lvByID.Rows(0)("Name"), lvByID.Rows(0)("Amount"), lvByID.Rows(0)("Born"))

        ' lvPerson is declared As Object so that Name, Amount and Born are read late-bound when
        ' printed.
        Dim lvPerson As Object = New Person
        CollectByEntity.SingleData.CollectData((lvPage), lvPerson)
        Console.WriteLine("CollectByEntity: Name={0}, Amount={1}, Born={2:yyyy-MM-dd}", lvPerson.Name, lvPerson.Amount, lvPerson.Born)

        Dim lvWhere As String = "", lvParams As New MyDBTools.DBBaseTool.ParameterCollection
        AutoGenWhereText.GetWhereText((lvPage), lvWhere, lvParams)
        Console.WriteLine("AutoGenWhereText:{0}", lvWhere)
        For Each lvParam In lvParams
            Console.WriteLine("  {0} = {1}", lvParam.ParameterName, lvParam.Value)
        Next

        ' The controls are blanked first, so the printed values can only come from lvRow, the row
        ' collected earlier.
        lvName.Text = "" : lvAmount.Text = "" : lvBorn.Text = "" : lvActive.Checked = False
        CollectByAttributes.SingleData.SetDataToCtrl((lvPage), lvRow)
        Console.WriteLine("SetDataToCtrl: Name={0}, Amount={1}, Born={2}, Active={3}", lvName.Text, lvAmount.Text, lvBorn.Text, lvActive.Checked)
    End Sub
End Module
