Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports MyTools
Imports MyDBTools
Imports MyWebTools
Imports MyExtensionsTools
Imports MyEnumTools


''' <summary>
''' Moves values between web controls and DataTable rows by pairing each DataTable column with a
''' control whose ID is a prefix (default "ctl_") plus the column name. SingleData handles one
''' container: its collect methods read a control for every column, convert the value through
''' BaseFun by the column's type, and write it into a row, and its set methods do the reverse.
''' MultipleData loops over the rows or items of a GridView, DataGrid or Repeater and hands each one
''' to SingleData as the container. The table's columns, not the controls, drive every loop, so each
''' column needs a matching control in each container.
''' </summary>
Public Class CollectByDataTable

    ''' <summary>
    ''' Works on one container control (a page, panel or grid row) and one DataRow at a time.
    ''' </summary>
    Public Class SingleData
        '**********************************************************************************
        'Date： 2015-04-27
        'Name： CollectData  
        'Module ：(DataTable -> Data -> Control)
        '   单笔数据
        '所需参数一个DataTable格式(Form表单名+栏位).
        '一笔Control
        '将DataTable内容抛给Control
        '**********************************************************************************
        Public Shared Sub CollectData(ByRef parCtrl As Object, ByRef parDT As DataTable _
                                     , Optional ByVal parCtlInitalName As String = "ctl_")
            ' Becomes True only if at least one column found a value; it decides whether the new
            ' row is kept.
            Dim lvMainFlag As Boolean = False
            ' NewRow gives the table's schema but does not attach the row, so a discarded row
            ' leaves parDT unchanged.
            Dim lcDRow As DataRow = parDT.NewRow
            '筛选条件
            CollectByDataTable.SingleData.CollectData(parCtrl, lcDRow, lvMainFlag, parCtlInitalName)
            '如果有任何资料就新增一笔
            If lvMainFlag = True Then
                ' Example with columns A and B: if ctl_A gives Nothing and ctl_B gives "5", the
                ' flag is True and the row is appended; if both give Nothing, nothing is added.
                parDT.Rows.Add(lcDRow)
            End If
        End Sub

        ''' <summary>
        ''' Fills the given row and reports through parAddRowFlag whether any control returned a
        ''' non-Nothing value; the caller decides whether to add the row.
        ''' </summary>
        Public Shared Sub CollectData(ByRef parCtrl As Object, ByRef parDataRow As DataRow, ByRef parAddRowFlag As Boolean _
                                      , Optional ByVal parCtlInitalName As String = "ctl_")
            Dim lvMainFlag As Boolean = False
            Dim lcCol As DataColumn  '字段
            Dim lvObjValue As Object '字段值

            '单笔DataTable数据收集
            For Each lcCol In parDataRow.Table.Columns

                '取出控件值
                lvObjValue = ObjCtrlTool.GetCtrlVal(parCtrl, parCtlInitalName & lcCol.ColumnName)

                '判断是否有任何栏位有值(用来判断是否新增一笔datarow)
                If lvObjValue IsNot Nothing Then
                    ' Every column is still assigned after this, even when the value is Nothing,
                    ' so the row is fully written in either case.
                    lvMainFlag = True
                End If

                '字段值转换依照字段类别 GetObjValByColDataType
                parDataRow(lcCol.ColumnName) = BaseFun.GetObjValByColDataType(lcCol, lvObjValue)

            Next
            '输出如过该单有任何一栏位有资料要新增一笔
            parAddRowFlag = lvMainFlag
        End Sub

        ''' <summary>
        ''' Same loop as the flag overload but without the any-value check, for writing into a row
        ''' the caller already owns.
        ''' </summary>
        Public Shared Sub CollectData(ByRef parCtrl As Object, ByRef parDataRow As DataRow _
                                     , Optional ByVal parCtlInitalName As String = "ctl_")
            Dim lcCol As DataColumn  '字段
            Dim lvObjValue As Object '字段值


            '单笔DataTable数据收集
            For Each lcCol In parDataRow.Table.Columns

                '取出控件值
                lvObjValue = ObjCtrlTool.GetCtrlVal(parCtrl, parCtlInitalName & lcCol.ColumnName)

                '字段值转换依照字段类别 GetObjValByColDataType
                parDataRow(lcCol.ColumnName) = BaseFun.GetObjValByColDataType(lcCol, lvObjValue)

            Next
        End Sub

        ''' <summary>
        ''' Shows only the first row; a Nothing table leaves the controls untouched, and an empty
        ''' table blanks them.
        ''' </summary>
        Public Shared Sub SetDataToCtrl(ByRef parCtrl As Object, ByRef parDT As DataTable _
                                        , Optional ByVal parCtlInitalName As String = "ctl_")
            '若datatable有资料，赌取第一笔至控制项
            If parDT IsNot Nothing Then
                If parDT.Rows.Count > 0 Then
                    SetDataToCtrl(parCtrl, parDT.Rows(0), parCtlInitalName)
                Else
                    '清空控件值
                    ClearCtrlData(parCtrl, parDT, parCtlInitalName)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Writes an empty string to the control of each column, whatever the column's type.
        ''' </summary>
        Public Shared Sub ClearCtrlData(ByRef parCtrl As Object, ByRef parDT As DataTable _
                                        , Optional ByVal parCtlInitalName As String = "ctl_")
            For Each lcCol As DataColumn In parDT.Columns
                '赋值
                ObjCtrlTool.SetCtrlVal(parCtrl, parCtlInitalName & lcCol.ColumnName, "")
            Next
        End Sub

        ''' <summary>
        ''' Converts each field through BaseFun by the column type before passing it to the control,
        ''' the reverse of the collect path.
        ''' </summary>
        Public Shared Sub SetDataToCtrl(ByRef parCtrl As Object, ByRef parDataRow As DataRow _
                                      , Optional ByVal parCtlInitalName As String = "ctl_")
            Dim lcCol As DataColumn  '栏位
            Dim lvCtrlVal As Object  '控件值

            '单笔DataTable数据收集
            For Each lcCol In parDataRow.Table.Columns

                '依照datatable栏位取出控件值
                lvCtrlVal = BaseFun.SetObjValByColDataType(lcCol, parDataRow(lcCol.ColumnName))

                '赋值
                ObjCtrlTool.SetCtrlVal(parCtrl, parCtlInitalName & lcCol.ColumnName, lvCtrlVal)

            Next
        End Sub

    End Class

    ''' <summary>
    ''' Each grid row or item is treated as its own container, so control IDs repeat per row and are
    ''' looked up inside that row.
    ''' </summary>
    Public Class MultipleData

        ''' <summary>
        ''' Appends one DataRow to parDT for each grid row that is not marked for deletion and has
        ''' at least one control value.
        ''' </summary>
        Public Shared Sub CollectData(ByRef parGridView As GridView, ByRef parDT As DataTable _
                                    , Optional ByVal parCtlInitalName As String = "ctl_" _
                                    , Optional ByVal parDelCBName As String = Nothing)
            '筛选条件
            Dim lvMainFlag As Boolean
            ' The value read from the control named by parDelCBName is joined with "" so that
            ' Nothing becomes an empty string before ToMyBoolean is applied.
            For Each lcDataRow As GridViewRow In parGridView.Rows
                '判斷是否有勾選刪除
                lvMainFlag = CStr(ObjCtrlTool.GetCtrlVal(lcDataRow, parDelCBName) & "").ToMyBoolean
                ' Only rows whose delete value converts to False are collected; rows marked True
                ' are left out of parDT.
                If lvMainFlag = False Then
                    CollectByDataTable.SingleData.CollectData(lcDataRow, parDT, parCtlInitalName)
                End If
            Next
        End Sub

        ''' <summary>
        ''' DataGrid version of the same collect loop, walking Items instead of Rows.
        ''' </summary>
        Public Shared Sub CollectData(ByRef parDataGrid As DataGrid, ByRef parDT As DataTable _
                                    , Optional ByVal parCtlInitalName As String = "ctl_" _
                                    , Optional ByVal parDelCBName As String = Nothing)
            '筛选条件
            Dim lvMainFlag As Boolean
            For Each lcDataRow As DataGridItem In parDataGrid.Items
                '判斷是否有勾選刪除
                lvMainFlag = CStr(ObjCtrlTool.GetCtrlVal(lcDataRow, parDelCBName) & "").ToMyBoolean
                If lvMainFlag = False Then
                    CollectByDataTable.SingleData.CollectData(lcDataRow, parDT, parCtlInitalName)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Repeater version; the raw string is kept and converted to a boolean in the test below.
        ''' </summary>
        Public Shared Sub CollectData(ByRef parRepeater As Repeater, ByRef parDT As DataTable _
                                      , Optional ByVal parCtlInitalName As String = "ctl_" _
                                      , Optional ByVal parDelCBName As String = Nothing)
            '筛选条件
            Dim lvMainFlag As String
            ' Only the items held in Items are visited.
            For Each lcDataRow As RepeaterItem In parRepeater.Items
                '判斷是否有勾選刪除
                lvMainFlag = CStr(ObjCtrlTool.GetCtrlVal(lcDataRow, parDelCBName) & "")
                If Not lvMainFlag.ToMyBoolean Then
                    CollectByDataTable.SingleData.CollectData(lcDataRow, parDT, parCtlInitalName)
                End If
            Next
        End Sub

        '所需参数一个grid datasource(DataTable)
        '资料表单名.
        '多笔(entity) 多笔Control(gridview) Datagrid   Repeater
        'DataRow -> Control
        Public Shared Sub SetDataToGridCtrl(ByRef parGridCtrl As DataGrid _
                                            , ByRef parDT As DataTable _
                                            , Optional ByVal parCtlInitalName As String = "ctl_")

            'datagrid rows loop    单笔
            For Each lcCtrlRow As DataGridItem In parGridCtrl.Items
                ' Relies on grid item N matching table row N; parDT must have at least as many
                ' rows as the grid has items, or the row lookup throws.
                CollectByDataTable.SingleData.SetDataToCtrl(lcCtrlRow, parDT.Rows(lcCtrlRow.ItemIndex), parCtlInitalName)
            Next
        End Sub

        ''' <summary>
        ''' GridView version; the same row-count and order requirement applies.
        ''' </summary>
        Public Shared Sub SetDataToGridCtrl(ByRef parGridCtrl As GridView _
                                            , ByRef parDT As DataTable _
                                            , Optional ByVal parCtlInitalName As String = "ctl_")

            'datagrid rows loop    单笔
            For Each lcCtrlRow As GridViewRow In parGridCtrl.Rows
                ' RowIndex picks the table row, so sorting or paging that changes the grid's row
                ' order against parDT fills controls from the wrong rows.
                CollectByDataTable.SingleData.SetDataToCtrl(lcCtrlRow, parDT.Rows(lcCtrlRow.RowIndex), parCtlInitalName)
            Next
        End Sub

        Public Shared Sub SetDataToGridCtrl(ByRef parRepeater As Repeater _
                                            , ByRef parDT As DataTable _
                                            , Optional ByVal parCtlInitalName As String = "ctl_")

            'datagrid rows loop    单笔
            For Each lcCtrlRow As RepeaterItem In parRepeater.Items
                ' Repeater items are matched by ItemIndex in the same way, so the repeater must
                ' have been bound in parDT's row order.
                CollectByDataTable.SingleData.SetDataToCtrl(lcCtrlRow, parDT.Rows(lcCtrlRow.ItemIndex), parCtlInitalName)
            Next

        End Sub
    End Class

End Class
