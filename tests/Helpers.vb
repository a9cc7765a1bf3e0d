' Test helpers: a page, bound controls, grids bound through a template, an entity and a search box
' as a page's own code declares them.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

<Serializable>
Public Class Person
    Public Property Name As String
    ''' <summary>
    ''' Unlike the example's Person, this entity has an Integer Age, the field the grid templates
    ''' and NewPage bind.
    ''' </summary>
    Public Property Age As Integer
    Public Property Born As Date
End Class

Public Class SearchBox
    Inherits TextBox
    Public Property WhereText As String
    Public Property WhereOperator As MyEnumTools.EnumSQL.WhereOperatorType
    Public Property DBFieldDataType As String
End Class

''' <summary>A grid row: bound Name and Age boxes and a Del CheckBox, inside a td cell when parInCell.</summary>
Public Class RowTemplate
    Implements ITemplate
    ''' <summary>
    ''' When True, the row's controls are put inside an HtmlTableCell one level below the item;
    ''' NewGrid sets it only for a Repeater.
    ''' </summary>
    Private ReadOnly mInCell As Boolean
    Public Sub New(parInCell As Boolean)
        mInCell = parInCell
    End Sub
    Public Sub InstantiateIn(container As Control) Implements ITemplate.InstantiateIn
        ' container is reassigned to the new cell, so the three adds below go into the cell.
        If mInCell Then container.Controls.Add(New HtmlTableCell) : container = container.Controls(0)
        container.Controls.Add(Bound(Of TextBox)("Name"))
        container.Controls.Add(Bound(Of TextBox)("Age"))
        ' Del has no DBFieldName attribute, so it is not a bound field; Fill finds it by the ID
        ' "Del" to tick it.
        container.Controls.Add(New CheckBox With {.ID = "Del"})
    End Sub
End Class

Public Module Helpers
    ''' <summary>
    ''' Works as the example's Bound does, but leaves adding the control to the caller.
    ''' </summary>
    Public Function Bound(Of T As {WebControl, New})(parField As String) As T
        Dim lvCtrl As New T With {.ID = "ctl_" & parField}
        lvCtrl.Attributes("DBFieldName") = parField
        Return lvCtrl
    End Function

    ''' <summary>A page whose form holds bound Name, Age and Born boxes with the given texts.</summary>
    Public Function NewPage(parName As String, parAge As String, parBorn As String) As Page
        Dim lvPage As New Page, lvForm As New HtmlForm
        ' The form is the page's first child, which is why tests reach it as lvPage.Controls(0) to
        ' add more controls.
        lvPage.Controls.Add(lvForm)
        For Each lvField In {"Name", "Age", "Born"}
            lvForm.Controls.Add(Bound(Of TextBox)(lvField))
        Next
        Fill(lvPage, parName, parAge, parBorn)
        Return lvPage
    End Function

    ''' <summary>
    ''' A Nothing parBorn leaves Born alone, because grid rows have no Born box; an empty string
    ''' still blanks it.
    ''' </summary>
    Public Sub Fill(parParent As Control, parName As String, parAge As String, Optional parBorn As String = Nothing, Optional parDel As Boolean = False)
        Text(parParent, "Name") = parName
        Text(parParent, "Age") = parAge
        If parBorn IsNot Nothing Then Text(parParent, "Born") = parBorn
        If parDel Then CType(parParent.FindControl("Del"), CheckBox).Checked = True
    End Sub

    ''' <summary>
    ''' A parameterized property over FindControl("ctl_" &amp; field). If no such box exists, CType
    ''' yields Nothing and using .Text throws NullReferenceException.
    ''' </summary>
    Public Property Text(parParent As Control, parField As String) As String
        Get
            Return CType(parParent.FindControl("ctl_" & parField), TextBox).Text
        End Get
        Set(value As String)
            CType(parParent.FindControl("ctl_" & parField), TextBox).Text = value
        End Set
    End Property

    ''' <summary>
    ''' Each array is one row in the order Name, Age, Born. With no arrays, the table has the three
    ''' columns and no rows.
    ''' </summary>
    Public Function NewTable(ParamArray parRows()() As Object) As DataTable
        Dim lvDT As New DataTable
        lvDT.Columns.Add("Name", GetType(String))
        lvDT.Columns.Add("Age", GetType(Integer))
        lvDT.Columns.Add("Born", GetType(Date))
        For Each lvRow In parRows
            lvDT.Rows.Add(lvRow)
        Next
        Return lvDT
    End Function

    Public Function Names(parDT As DataTable) As Object()
        Return parDT.Rows.Cast(Of DataRow).Select(Function(r) r("Name")).ToArray()
    End Function

    ''' <summary>A grid bound to parRows rows through RowTemplate, inside a page's form.</summary>
    Public Function NewGrid(Of T As {Control, New})(parRows As Integer) As T
        ' The template wraps controls in a cell only for a Repeater.
        Dim lvGrid As New T, lvTemplate As New RowTemplate(TypeOf lvGrid Is Repeater)
        Dim lvPage As New Page, lvForm As New HtmlForm
        lvPage.Controls.Add(lvForm)
        lvForm.Controls.Add(lvGrid)
        If TypeOf lvGrid Is GridView Then
            ' The late-bound Object cast reaches members that T's constraint does not expose.
            ' Turning off AutoGenerateColumns leaves the template column as the only column.
            CType(lvGrid, Object).AutoGenerateColumns = False
            CType(lvGrid, Object).Columns.Add(New TemplateField With {.ItemTemplate = lvTemplate})
        ElseIf TypeOf lvGrid Is DataGrid Then
            CType(lvGrid, Object).AutoGenerateColumns = False
            CType(lvGrid, Object).Columns.Add(New TemplateColumn With {.ItemTemplate = lvTemplate})
        Else
            CType(lvGrid, Object).ItemTemplate = lvTemplate
        End If
        ' The data source is the integers 0 to parRows − 1. Only their count matters, since
        ' DataBind makes one item per element and the template ignores the values.
        CType(lvGrid, Object).DataSource = Enumerable.Range(0, parRows).ToList()
        lvGrid.DataBind()
        Return lvGrid
    End Function

    ''' <summary>Runs parAction with the app setting DateFormatType set to parValue.</summary>
    Public Sub WithDateFormatType(parValue As String, parAction As Action)
        Dim lvSettings = Configuration.ConfigurationManager.AppSettings
        ' AppSettings is read-only at run time, so reflection clears the non-public IsReadOnly
        ' flag on NameObjectCollectionBase to allow the write.
        GetType(Specialized.NameObjectCollectionBase).GetProperty("IsReadOnly", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(lvSettings, False)
        lvSettings("DateFormatType") = parValue
        Try
            parAction()
        Finally
            ' The key is removed even when the action fails, so later tests see no setting; test
            ' parallelization is disabled for the assembly, so no other test runs meanwhile.
            lvSettings.Remove("DateFormatType")
        End Try
    End Sub

    ''' <summary>Runs parAction while the current request's handler is parPage.</summary>
    Public Sub InRequest(parPage As Page, parAction As Action)
        AppDomain.CurrentDomain.SetData(".appPath", AppDomain.CurrentDomain.BaseDirectory)
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        ' A hand-built context is installed, and its Handler is set to parPage so that code that
        ' takes the page from the current request finds this one.
        HttpContext.Current = New HttpContext(New HttpRequest("", "http://localhost/", ""), New HttpResponse(New IO.StringWriter))
        HttpContext.Current.Handler = parPage
        Try
            parAction()
        Finally
            ' The context is reset even on failure, so later tests run with no current request.
            HttpContext.Current = Nothing
        End Try
    End Sub
End Module
