' Moves values between ASP.NET form controls and ADO.NET data by matching each control's
' DBFieldName to a column name. The name is taken from the control's Attributes collection, or
' else from a late-bound DBFieldName property. SingleData works on one container: CollectData
' reads values through GetCtrlVal into a DataRow and converts them with
' BaseFun.GetObjValByColDataType, while SetDataToCtrl writes column values back through
' SetCtrlVal. MultipleData calls SingleData once per GridView row, DataGrid item or Repeater item.
' It pairs each item with a new row when collecting, or with the table row at the same index when
' filling. Inside SingleData's loops, an error raised by one control is swallowed and that control
' is skipped.
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports MyWebTools.ObjCtrlTool
Imports MyEnumTools
Imports MyExtensionsTools

''' <summary>
''' Only holds the two nested classes; it has no members of its own.
''' </summary>
Public Class CollectByAttributes

    ''' <summary>
    ''' Shared routines for one container of controls. Apart from the two-argument CollectData, each
    ''' routine also descends into HtmlTableCell children that hold controls.
    ''' </summary>
    Public Class SingleData
        ''' <summary>根据ASPX页面中的可视对象添加任何属性指示（属性名：DBFieldName）的属性值到指定DataTable中，
        ''' 任一个符合条件的控件很如被添加，则传入的DataTable一定会有相应的DataRow加入</summary>
        ''' <param name="parParentCtrl">指定页面中的控件作为父控件，函数会将分析该控件中的所有控件</param>
        ''' <param name="parDT">用于接收值的 DataTable ，如果有被添加上的Row，则在添加后，不用外部添加</param>
        ''' <remarks></remarks>
        Public Shared Sub CollectData(ByRef parParentCtrl As Object, ByRef parDT As DataTable)
            ' A Page is swapped for the HTML form object that BaseFun.GetPageHtmlFormObj returns.
            ' Because the parameter is ByRef, a variable the caller passed now refers to that form
            ' as well.
            If TypeOf parParentCtrl Is Page Then
                parParentCtrl = BaseFun.GetPageHtmlFormObj(parParentCtrl)
            End If

            Dim lvIsAddrowFlag As Boolean
            lvIsAddrowFlag = False

            Dim lvTempdrRow As DataRow
            ' NewRow gives a detached row with the table's schema and defaults. It joins parDT
            ' only if some control supplied a non-empty value, so a form with every bound control
            ' empty adds nothing.
            lvTempdrRow = parDT.NewRow

            Call CollectData(parParentCtrl, lvTempdrRow, lvIsAddrowFlag)

            If lvIsAddrowFlag Then
                parDT.Rows.Add(lvTempdrRow)
            End If
        End Sub

        ''' <summary>根据ASPX页面中的可视对象添加任何属性指示（属性名：DBFieldName）的属性值到指定DataRow中</summary>
        ''' <param name="parParentCtrl">指定页面中的控件作为父控件，函数会将分析该控件中的所有控件</param>
        ''' <param name="parDataRow">用于接收值的 DataRow</param>
        ''' <param name="parAddRowFlag">指示是否改变了传入的 DataRow 的值</param>
        ''' <remarks></remarks>
        Public Shared Sub CollectData(ByRef parParentCtrl As Object, ByRef parDataRow As DataRow, ByRef parAddRowFlag As Boolean)
            If TypeOf parParentCtrl Is Page Then
                parParentCtrl = BaseFun.GetPageHtmlFormObj(parParentCtrl)
            End If

            ' Records values found at this level only; the recursive calls for table cells report
            ' through parAddRowFlag directly.
            Dim lvIsAddrow As Boolean
            lvIsAddrow = False

            Dim lvDBFieldName As String = ""
            ' Only direct children are scanned. The one exception is HtmlTableCell, which is
            ' searched recursively below. Any other nested container is not searched. A parent
            ' without Controls fails here, outside the Try.
            For Each itemCtrl In parParentCtrl.Controls

                Try
                    ' A table cell's contents are searched before the cell's own attribute check.
                    ' A cell that also carries a DBFieldName is then read as a control itself.
                    If TypeOf itemCtrl Is HtmlControls.HtmlTableCell AndAlso CType(itemCtrl, Control).HasControls Then
                        Call CollectData(itemCtrl, parDataRow, parAddRowFlag)
                    End If

                    ' A control without an Attributes collection throws here and ends in the
                    ' Catch. When the attribute is missing or empty, the late-bound DBFieldName
                    ' property is tried, and a control with neither also ends in the Catch.
                    lvDBFieldName = itemCtrl.Attributes("DBFieldName")
                    If (lvDBFieldName & "") = "" Then
                        lvDBFieldName = itemCtrl.DBFieldName
                    End If

                    ' In VB a string compared with Nothing matches the empty string, so blank
                    ' names are skipped. Names that are not columns of the row's table are skipped
                    ' too.
                    If lvDBFieldName <> Nothing AndAlso parDataRow.Table.Columns.Contains(lvDBFieldName) Then
                        Dim tempObj As Object = GetCtrlVal(itemCtrl)
                        ' Only a value whose text is non-empty marks the row for adding. An empty
                        ' text box therefore leaves its column at the NewRow default.
                        If tempObj IsNot Nothing AndAlso tempObj.ToString <> Nothing Then
                            lvIsAddrow = True
                            ' Booleans become "1" or "0" before column conversion. For example, a
                            ' checked box returning True is passed to GetObjValByColDataType as
                            ' "1" together with the target column.
                            If TypeOf tempObj Is Boolean Then
                                parDataRow(lvDBFieldName) = BaseFun.GetObjValByColDataType(parDataRow.Table.Columns(lvDBFieldName), _
                                                            IIf(tempObj = True, "1", "0"))
                            Else
                                parDataRow(lvDBFieldName) = _
                                    BaseFun.GetObjValByColDataType(parDataRow.Table.Columns(lvDBFieldName), tempObj)

                            End If
                        End If
                    End If
                Catch ex As Exception

                End Try
            Next

            ' Values found here or in the HtmlTableCell children searched above decide whether the
            ' caller adds the row.
            parAddRowFlag = parAddRowFlag OrElse lvIsAddrow
        End Sub
        ''' <summary>
        ''' Uses the same matching and conversion as the three-argument overload, but reports
        ''' nothing about whether a value was found. It does not descend into HtmlTableCell
        ''' children, so only controls directly under the parent are read.
        ''' </summary>
        Public Shared Sub CollectData(ByRef parParentCtrl As Object, ByRef parDataRow As DataRow)
            If TypeOf parParentCtrl Is Page Then
                parParentCtrl = BaseFun.GetPageHtmlFormObj(parParentCtrl)
            End If

            Dim lvDBFieldName As String = ""
            For Each itemCtrl In parParentCtrl.Controls
                Try
                    lvDBFieldName = itemCtrl.Attributes("DBFieldName")

                    If (lvDBFieldName & "") = "" Then
                        lvDBFieldName = itemCtrl.DBFieldName
                    End If

                    If lvDBFieldName <> Nothing AndAlso parDataRow.Table.Columns.Contains(lvDBFieldName) Then
                        Dim tempObj As Object = GetCtrlVal(itemCtrl)
                        ' As above, an empty value leaves the column untouched rather than
                        ' clearing it.
                        If tempObj IsNot Nothing AndAlso tempObj.ToString <> Nothing Then
                            If TypeOf tempObj Is Boolean Then
                                parDataRow(lvDBFieldName) = BaseFun.GetObjValByColDataType(parDataRow.Table.Columns(lvDBFieldName), _
                                                            IIf(tempObj = True, "1", "0"))
                            Else
                                parDataRow(lvDBFieldName) = BaseFun.GetObjValByColDataType(parDataRow.Table.Columns(lvDBFieldName), tempObj)
                            End If
                        End If


                    End If
                Catch ex As Exception

                End Try
            Next
        End Sub

        ''' <summary>清空有取属性值的Ctrl中的数据</summary>
        ''' <param name="parParentCtrl">指定页面中的控件作为父控件，函数会将分析该控件中的所有控件</param>
        ''' <remarks></remarks>
        Public Shared Sub ClearCtrlData(ByRef parParentCtrl As Object, ByRef parDT As DataTable)
            ' A blank row of parDT, never added to it, fills every bound control with empty text,
            ' whatever rows parDT holds.
            Call SetDataToCtrl(parParentCtrl, parDT.NewRow)
        End Sub

        ''' <summary>根据parDataRow中指定的列名，将值填入ASPX页面中有指定属性（属性名：DBFieldName，值为列名）的HTML控件中
        ''' 如果控件有Items属性，则添加到Items中，否则直接赋值 </summary>
        ''' <param name="parParentCtrl">指定页面中的控件作为父控件，函数会将分析该控件中的所有控件</param>
        ''' <param name="parDataRow">
        ''' 在该行中存在符合条件的列名，则以该列的值填入有属性绑定定到列的HTML控件(页面中的值不为“空值”，Nothing或“”为空值)
        ''' "属性绑定定到列":字段名相同或有属性（属性名：DBFieldName，值为列名）指向（指向的属性优先）
        ''' </param>
        ''' <remarks></remarks>
        Public Shared Sub SetDataToCtrl(ByRef parParentCtrl As Object, ByRef parDataRow As DataRow)
            If TypeOf parParentCtrl Is Page Then
                parParentCtrl = BaseFun.GetPageHtmlFormObj(parParentCtrl)
            End If

            Dim lvDBFieldName As String = ""
            For Each itemCtrl In parParentCtrl.Controls
                Try
                    ' Cell contents are filled before the cell itself is checked for a binding of
                    ' its own.
                    If TypeOf itemCtrl Is HtmlControls.HtmlTableCell AndAlso CType(itemCtrl, Control).HasControls Then
                        Call SetDataToCtrl(itemCtrl, parDataRow)
                    End If

                    lvDBFieldName = itemCtrl.Attributes("DBFieldName")

                    If (lvDBFieldName & "") = "" Then
                        lvDBFieldName = itemCtrl.DBFieldName
                    End If

                    ' Only controls whose name is a column of the row's table are written; all
                    ' other controls keep their current content.
                    If lvDBFieldName <> Nothing AndAlso parDataRow.Table.Columns.Contains(lvDBFieldName) Then
                        Dim tempColDataTypeObj As Object = parDataRow.Table.Columns(lvDBFieldName)
                        ' Appending "" hands the conversion the column value's text rather than
                        ' its typed value. SetObjValByColDataType then receives that text together
                        ' with the column before SetCtrlVal applies the result.
                        Dim tempTobj As Object = parDataRow(lvDBFieldName) & ""
                        Dim tempObj As Object = BaseFun.SetObjValByColDataType(tempColDataTypeObj, tempTobj)

                        '设置新添加的项时，直接赋值
                        SetCtrlVal(itemCtrl, tempObj)

                    End If
                Catch ex As Exception

                End Try
            Next
        End Sub

        ''' <summary>根据parDataRow中指定的列名，将值填入ASPX页面中有指定属性（属性名：DBFieldName，值为列名）的HTML控件中
        ''' 如果控件有Items属性，则添加到Items中，否则直接赋值 </summary>
        ''' <param name="parParentCtrl">指定页面中的控件作为父控件，函数会将分析该控件中的所有控件</param>
        ''' <param name="parDataRow">
        ''' 在该行中存在符合条件的列名，则以该列的值填入有属性绑定定到列的HTML控件(页面中的值不为“空值”，Nothing或“”为空值)
        ''' "属性绑定定到列":字段名相同或有属性（属性名：DBFieldName，值为列名）指向（指向的属性优先）
        ''' </param>
        ''' <param name="parAddItem">如果控件有Items属性（如：ListBox），true为添加到Items中，否则拦在终止程序运行不添加，开始拦截前会先清空</param>
        ''' <remarks></remarks>
        Public Shared Sub SetDataToCtrl(ByRef parParentCtrl As Object, ByRef parDataRow As DataRow, ByVal parAddItem As Boolean)
            If TypeOf parParentCtrl Is Page Then
                parParentCtrl = BaseFun.GetPageHtmlFormObj(parParentCtrl)
            End If

            Dim lvDBFieldName As String = ""
            For Each itemCtrl In parParentCtrl.Controls

                Try
                    If TypeOf itemCtrl Is HtmlControls.HtmlTableCell AndAlso CType(itemCtrl, Control).HasControls Then
                        Call SetDataToCtrl(itemCtrl, parDataRow, parAddItem)
                    End If

                    lvDBFieldName = itemCtrl.Attributes("DBFieldName")

                    If (lvDBFieldName & "") = "" Then
                        lvDBFieldName = itemCtrl.DBFieldName
                    End If

                    If lvDBFieldName <> Nothing AndAlso parDataRow.Table.Columns.Contains(lvDBFieldName) Then
                        ' Here the column is typed as DataColumn; the conversion steps that follow
                        ' match the two-argument overload.
                        Dim tempColDataTypeObj As DataColumn = parDataRow.Table.Columns(lvDBFieldName)
                        Dim tempTobj As Object = parDataRow(lvDBFieldName) & ""
                        Dim tempObj As Object = BaseFun.SetObjValByColDataType(tempColDataTypeObj, tempTobj)

                        '设置新添加的项时，直接赋值
                        If parAddItem Then
                            ' When parAddItem is True the value is assigned through SetCtrlVal, as
                            ' in the two-argument overload. When it is False, SetCtrlValByAddItem
                            ' is called and receives that False as its flag.
                            SetCtrlVal(itemCtrl, tempObj)
                        Else
                            '设置新添加的项时，不赋值，只添加
                            SetCtrlValByAddItem(itemCtrl, tempObj, parAddItem)
                        End If
                    End If
                Catch ex As Exception

                End Try
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Applies SingleData to repeating data controls. Collecting builds one new row per item, and
    ''' filling maps each item's index to the table row at that position.
    ''' </summary>
    Public Class MultipleData
        Public Shared Sub CollectData(ByRef parGridView As Web.UI.WebControls.GridView, ByRef parDT As DataTable)
            ' Passes no checkbox name, so no row is skipped.
            Call CollectData(parGridView, parDT, Nothing)
        End Sub
        Public Shared Sub CollectData(ByRef parGridView As Web.UI.WebControls.GridView, ByRef parDT As DataTable, ByVal parDelCBName As String)
            Dim lvIsAddrowFlag As Boolean
            For Each itemGridRow As Web.UI.WebControls.GridViewRow In parGridView.Rows
                ' The flag is reset for each grid row, so one row's values never cause another row
                ' to be added.
                lvIsAddrowFlag = False
                Dim lvIsDel As Boolean = False
                ' A parDelCBName of Nothing or empty turns the check off. Otherwise the named
                ' control's value is read through GetCtrlVal and its text converted by
                ' ToMyBoolean, and a row where that gives True is left out of parDT.
                If parDelCBName <> Nothing Then
                    lvIsDel = GetCtrlVal(itemGridRow, parDelCBName).ToString().ToMyBoolean()
                End If

                If lvIsDel = False Then
                    Dim tempDR = parDT.NewRow()
                    ' A GridViewRow's Controls are its cells, so SingleData scans each cell's
                    ' direct children plus any nested HtmlTableCells. Any cell that yields a value
                    ' makes the row count. For example, with three cells where only the second
                    ' holds a filled TextBox, the row is still added with just that one column
                    ' set.
                    For Each item In itemGridRow.Controls
                        Dim tempIsAddRow As Boolean = False
                        Call SingleData.CollectData(item, tempDR, tempIsAddRow)
                        If tempIsAddRow AndAlso lvIsAddrowFlag = False Then lvIsAddrowFlag = True
                    Next

                    ' The row joins parDT only when at least one cell produced a non-empty value,
                    ' so blank rows are dropped.
                    If lvIsAddrowFlag Then parDT.Rows.Add(tempDR)
                End If
            Next
        End Sub

        Public Shared Sub CollectData(ByRef parDataGrid As Web.UI.WebControls.DataGrid, ByRef parDT As DataTable)
            Call CollectData(parDataGrid, parDT, Nothing)
        End Sub
        ''' <summary>
        ''' Same flow as the GridView overload, iterating DataGrid.Items instead of Rows.
        ''' </summary>
        Public Shared Sub CollectData(ByRef parDataGrid As Web.UI.WebControls.DataGrid, ByRef parDT As DataTable, ByVal parDelCBName As String)
            Dim lvIsAddrowFlag As Boolean
            For Each itemGridRow As Web.UI.WebControls.DataGridItem In parDataGrid.Items
                lvIsAddrowFlag = False
                Dim lvIsDel As Boolean = False
                If parDelCBName <> Nothing Then
                    lvIsDel = GetCtrlVal(itemGridRow, parDelCBName).ToString().ToMyBoolean()
                End If

                If lvIsDel = False Then
                    Dim tempDR = parDT.NewRow()
                    For Each item In itemGridRow.Controls
                        Dim tempIsAddRow As Boolean = False
                        Call SingleData.CollectData(item, tempDR, tempIsAddRow)
                        If tempIsAddRow AndAlso lvIsAddrowFlag = False Then lvIsAddrowFlag = True
                    Next

                    If lvIsAddrowFlag Then parDT.Rows.Add(tempDR)
                End If
            Next
        End Sub

        ''' <summary>
        ''' The literal False is passed to a ByRef parameter, so the flag the call sets lands in a
        ''' temporary and is discarded. parRow is filled, but the caller learns nothing about
        ''' whether any value was found.
        ''' </summary>
        Public Shared Sub CollectData(ByRef parGridItem As Web.UI.WebControls.DataGridItem, ByRef parRow As DataRow)
            For Each itemGridCell In parGridItem.Controls
                Call SingleData.CollectData(itemGridCell, parRow, False)
            Next
        End Sub

        Public Shared Sub CollectData(ByRef parRepeater As Web.UI.WebControls.Repeater, ByRef parDT As DataTable)
            Call CollectData(parRepeater, parDT, Nothing)
        End Sub
        Public Shared Sub CollectData(ByRef parRepeater As Web.UI.WebControls.Repeater, ByRef parDT As DataTable, ByVal parDelCBName As String)
            Dim lvIsAddrowFlag As Boolean
            For Each itemGridRow As Web.UI.WebControls.RepeaterItem In parRepeater.Items
                lvIsAddrowFlag = False
                Dim lvIsDel As Boolean = False
                If parDelCBName <> Nothing Then
                    lvIsDel = GetCtrlVal(itemGridRow, parDelCBName).ToString().ToMyBoolean()
                End If

                If lvIsDel = False Then
                    Dim tempDR = parDT.NewRow()
                    Dim tempIsAddRow As Boolean = False
                    ' Unlike the grid overloads, the item itself is handed to SingleData. The
                    ' controls directly in the item template are read, rather than the children of
                    ' each cell.
                    SingleData.CollectData(itemGridRow, tempDR, tempIsAddRow)
                    If tempIsAddRow AndAlso lvIsAddrowFlag = False Then lvIsAddrowFlag = True
                    ' With one call per item, lvIsAddrowFlag simply mirrors tempIsAddRow.
                    If lvIsAddrowFlag Then parDT.Rows.Add(tempDR)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Scans the children of each of the item's direct controls, one level deeper than the
        ''' Repeater overload above. It again discards the found-value flag.
        ''' </summary>
        Public Shared Sub CollectData(ByRef parRepeaterItem As Web.UI.WebControls.RepeaterItem, ByRef parRow As DataRow)
            For Each itemCell In parRepeaterItem.Controls
                SingleData.CollectData(itemCell, parRow, False)
            Next
        End Sub


        ''' <summary>整行赋值</summary>
        ''' <param name="parGridCtrl">指定页面中的控件作为父控件，函数会将分析该控件中的所有控件</param>
        ''' <remarks></remarks>
        Public Shared Sub SetDataToGridCtrl(ByRef parGridCtrl As Web.UI.WebControls.DataGrid, ByRef parDT As DataTable)
            For Each gItem As Web.UI.WebControls.DataGridItem In parGridCtrl.Items
                For Each ItemCtrl In gItem.Controls
                    ' Item i is filled from parDT.Rows(i) by ItemIndex, so the table must hold at
                    ' least as many rows as the grid has items, in the same order. An index beyond
                    ' the table raises an exception that is not caught here.
                    SingleData.SetDataToCtrl(ItemCtrl, parDT.Rows(gItem.ItemIndex))
                Next
            Next
        End Sub

        ''' <summary>整行赋值</summary>
        ''' <param name="parGridCtrl">指定页面中的控件作为父控件，函数会将分析该控件中的所有控件</param>
        ''' <remarks></remarks>
        Public Shared Sub SetDataToGridCtrl(ByRef parGridCtrl As Web.UI.WebControls.GridView, ByRef parDT As DataTable)
            ' RowIndex pairs each grid row with the table row at the same position, the same rule
            ' as the DataGrid overload.
            For Each gItem As Web.UI.WebControls.GridViewRow In parGridCtrl.Rows
                For Each ItemCtrl In gItem.Controls
                    SingleData.SetDataToCtrl(ItemCtrl, parDT.Rows(gItem.RowIndex))
                Next
            Next
        End Sub

        ''' <summary>整行赋值</summary>
        ''' <param name="parRepeater">指定页面中的控件作为父控件，函数会将分析该控件中的所有控件</param>
        ''' <remarks></remarks>
        Public Shared Sub SetDataToGridCtrl(ByRef parRepeater As Web.UI.WebControls.Repeater, ByRef parDT As DataTable)
            ' ItemIndex again selects the table row. A Repeater's Items hold only data items, so
            ' header and footer templates are not filled.
            For Each gItem As Web.UI.WebControls.RepeaterItem In parRepeater.Items
                For Each ItemCtrl In gItem.Controls
                    SingleData.SetDataToCtrl(ItemCtrl, parDT.Rows(gItem.ItemIndex))
                Next
            Next
        End Sub

    End Class
End Class
