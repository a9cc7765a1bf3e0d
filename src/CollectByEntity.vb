''' <summary>
''' Moves values between ASP.NET web controls and the public properties of an entity object,
''' matching each control's DBFieldName attribute to a property name by reflection. SingleData works
''' on one container: CollectData reads control values into the entity, while SetDataToCtrl and
''' ClearCtrlData write entity values back into the controls. MultipleData runs those
''' single-container routines over every row of a GridView, DataGrid or Repeater. It reuses one
''' entity instance, resets it before each row and deep-copies it into the result list. The private
''' helpers at the end do the property lookup, type conversion and reset that both nested classes
''' share, and control reads and writes go through MyWebTools.ObjCtrlTool.
''' </summary>
Public Class CollectByEntity
    Public Class SingleData
        ''' <summary>
        ''' 根据页面上控件的名称收集数据(遍历所有控件，用控件中的DBFieldName获取对应实体名称)
        ''' </summary>
        ''' <param name="parParentCtrl">如果为空则按照Me指定</param>
        ''' <param name="parEntityObj"></param>
        ''' <remarks></remarks>
        Public Shared Sub CollectData(ByRef parParentCtrl As Object, ByRef parEntityObj As Object)
            ' Only handed on to the three-argument overload; the flag it gets back is not returned
            ' to the caller.
            Dim lvRowChange As Boolean = False
            ' With no container given, the page handling the current request is used, so this
            ' needs a live HttpContext.
            If parParentCtrl Is Nothing Then
                parParentCtrl = CType(System.Web.HttpContext.Current.Handler, Web.UI.Page)
            End If
            ' A page's field controls sit inside its form, so the page is replaced by an HtmlForm
            ' among its direct children, and if there are several the last one found wins. Because
            ' the parameter is ByRef, the caller's variable ends up pointing at that form.
            If TypeOf parParentCtrl Is Web.UI.Page Then
                For Each lvTmpCtrl In parParentCtrl.Controls
                    If TypeOf lvTmpCtrl Is Web.UI.HtmlControls.HtmlForm Then
                        parParentCtrl = lvTmpCtrl
                    End If
                Next
            End If
            SingleData.CollectData(parParentCtrl, parEntityObj, lvRowChange)
        End Sub
        ''' <summary>
        ''' 根据页面上控件的名称收集数据(遍历所有控件，用控件中的DBFieldName获取对应实体名称)
        ''' </summary>
        ''' <param name="parParentCtrl"></param>
        ''' <param name="parEntityObj"></param>
        ''' <param name="parAddRowFlag">dataGrid调用的时候用来判断是否有赋值的控件</param>
        ''' <remarks></remarks>
        Public Shared Sub CollectData(ByRef parParentCtrl As Object, ByRef parEntityObj As Object, ByRef parAddRowFlag As Boolean)
            Dim lvRowChange As Boolean = False
            Dim lvDBFieldName As String = ""
            ' The entity's public properties are fetched once, so each control's attribute can be
            ' checked by name before any value is read.
            Dim lvEntity As Array = parEntityObj.GetType.GetProperties()
            Dim lvCtrl, lvVal As Object
            ' Only direct children of the container are visited and nothing recurses, so a field
            ' control inside a panel inside this container is not reached.
            For Each lvCtrl In parParentCtrl.Controls
                Try
                    ' This is late-bound: a child without an Attributes collection, such as a
                    ' literal, throws here and is skipped by the Catch.
                    lvDBFieldName = lvCtrl.Attributes("DBFieldName")
                    ' VB treats Nothing as an empty string in this comparison, so a missing
                    ' attribute and an empty one both fail. A name that matches only a read-only
                    ' property passes this check, but SetEntityVal then writes nothing.
                    If lvDBFieldName <> Nothing AndAlso CollectByEntity.EntityNameIsExist(lvEntity, lvDBFieldName) Then
                        lvVal = MyWebTools.ObjCtrlTool.GetCtrlVal(lvCtrl)
                        If lvVal IsNot Nothing Then
                            ' Empty text counts as no input: a TextBox left blank leaves the
                            ' property untouched and does not set the row flag.
                            If lvVal.ToString <> Nothing Then
                                lvRowChange = True
                                ' If SetEntityVal throws, for instance when Convert.ChangeType
                                ' cannot turn the value into the property's type, the Catch skips
                                ' this control and the property keeps its earlier value.
                                CollectByEntity.SetEntityVal(parEntityObj, lvDBFieldName, lvVal)
                            End If
                        End If
                    End If
                Catch ex As Exception

                End Try
            Next
            ' True when at least one control supplied a non-empty value; MultipleData uses this to
            ' leave blank rows out.
            parAddRowFlag = lvRowChange
        End Sub
        ''' <summary>
        ''' Resolves the container the same way as CollectData, then copies the entity's current
        ''' values into the controls, so what the controls end up showing depends wholly on the
        ''' values the caller's entity holds.
        ''' </summary>
        Public Shared Sub ClearCtrlData(ByRef parParentCtrl As Object, ByRef parEntityObj As Object)
            If parParentCtrl Is Nothing Then
                parParentCtrl = CType(System.Web.HttpContext.Current.Handler, Web.UI.Page)
            End If
            If TypeOf parParentCtrl Is Web.UI.Page Then
                For Each lvTmpCtrl In parParentCtrl.Controls
                    If TypeOf lvTmpCtrl Is Web.UI.HtmlControls.HtmlForm Then
                        parParentCtrl = lvTmpCtrl
                    End If
                Next
            End If
            SetDataToCtrl(parParentCtrl, parEntityObj)
        End Sub
        ''' <summary>
        ''' Works in the reverse direction of CollectData: each direct child whose DBFieldName names
        ''' an entity property gets that property's value through SetObjVal. When ClearCtrlData
        ''' calls this, the container is already a form, so the resolution below changes nothing.
        ''' </summary>
        Public Shared Sub SetDataToCtrl(ByRef parParentCtrl As Object, ByRef parEntityObj As Object)
            If parParentCtrl Is Nothing Then
                parParentCtrl = CType(System.Web.HttpContext.Current.Handler, Web.UI.Page)
            End If
            If TypeOf parParentCtrl Is Web.UI.Page Then
                For Each lvTmpCtrl In parParentCtrl.Controls
                    If TypeOf lvTmpCtrl Is Web.UI.HtmlControls.HtmlForm Then
                        parParentCtrl = lvTmpCtrl
                    End If
                Next
            End If
            Dim lvDBFieldName As String = ""
            Dim lvEntity As Array = parEntityObj.GetType.GetProperties()
            ' Each control gets its own Try, so a failure on one control still lets the remaining
            ' controls be filled.
            For Each lvCtrl In parParentCtrl.Controls
                Try
                    lvDBFieldName = lvCtrl.Attributes("DBFieldName")
                    If lvDBFieldName <> Nothing AndAlso CollectByEntity.EntityNameIsExist(lvEntity, lvDBFieldName) Then
                        CollectByEntity.SetObjVal(parEntityObj, lvDBFieldName, lvCtrl)
                    End If
                Catch ex As Exception
                End Try
            Next
        End Sub
    End Class
    Public Class MultipleData
        ''' <summary>
        ''' Serializes to memory and reads the bytes back to give an independent copy;
        ''' BinaryFormatter requires the entity type to be serializable, otherwise Serialize throws.
        ''' </summary>
        Private Shared Function DeepClone(Of T)(ByVal obj As T) As T
            Using ms As New IO.MemoryStream
                Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                formatter.Serialize(ms, obj)
                ms.Position = 0
                Return formatter.Deserialize(ms)
            End Using
        End Function
        Public Shared Function CollectData(ByRef parGridView As Web.UI.WebControls.GridView, ByVal parEntityObj As Object) As Generic.List(Of Object)
            Return CollectData(parGridView, parEntityObj, Nothing)
        End Function
        ''' <summary>
        ''' Returns one entity copy for each grid row that is not marked for deletion and has at
        ''' least one non-empty field.
        ''' </summary>
        Public Shared Function CollectData(ByRef parGridView As Web.UI.WebControls.GridView, ByVal parEntityObj As Object, ByVal parDelCBName As String) As Generic.List(Of Object)
            Dim lvResultList As New Generic.List(Of Object)
            Dim lvTmpRow As Web.UI.WebControls.GridViewRow
            Dim lvRowChange As Boolean = False
            Dim lvDelFlag As Boolean = False
            Dim lvRowFlag As Boolean
            Dim lvDataRowObj As Object
            For Each lvTmpRow In parGridView.Rows
                lvRowChange = False
                ' The one entity instance is reused for every row, so it is reset first. Without
                ' the reset, a field left blank in this row would keep the previous row's value,
                ' because CollectData writes only non-empty values.
                CollectByEntity.ClearEntityVal(parEntityObj)
                lvDelFlag = False
                ' An empty or Nothing name turns the deletion check off. Otherwise the named
                ' control in the row is read and converted with ExtenBoolean.ToMyBoolean, and a
                ' true result skips the row.
                If parDelCBName <> Nothing Then
                    lvDelFlag = MyExtensionsTools.ExtenBoolean.ToMyBoolean(MyWebTools.ObjCtrlTool.GetCtrlVal(lvTmpRow, parDelCBName).ToString)
                End If
                If lvDelFlag = False Then
                    ' Each cell is treated as a container for SingleData.CollectData, so only
                    ' controls placed directly in a cell are read.
                    For Each lvTmpCtrlCell In lvTmpRow.Controls
                        lvRowFlag = False
                        CollectByEntity.SingleData.CollectData(lvTmpCtrlCell, parEntityObj, lvRowFlag)
                        ' Once any cell reports input, the row counts as changed. With three cells
                        ' where only the second holds a filled TextBox, the flags are False, True,
                        ' False and the row is kept. A row with all fields blank is left out, so
                        ' the list can be shorter than Rows.
                        If lvRowFlag AndAlso Not lvRowChange Then lvRowChange = True
                    Next
                    ' A copy is needed because parEntityObj is reset and refilled for the next
                    ' row; adding it directly would fill the list with one object holding the last
                    ' row's values.
                    lvDataRowObj = MultipleData.DeepClone(parEntityObj)
                    If lvRowChange Then lvResultList.Add(lvDataRowObj)
                End If
            Next
            Return lvResultList
        End Function
        Public Shared Function CollectData(ByRef parDataGrid As Web.UI.WebControls.DataGrid, ByVal parEntityObj As Object) As Generic.List(Of Object)
            Return CollectData(parDataGrid, parEntityObj, Nothing)
        End Function
        ''' <summary>
        ''' Follows the same per-row steps as the GridView overload, over DataGrid items; here the
        ''' copy is made only for rows that are kept.
        ''' </summary>
        Public Shared Function CollectData(ByRef parDataGrid As Web.UI.WebControls.DataGrid, ByVal parEntityObj As Object, ByVal parDelCBName As String) As Generic.List(Of Object)
            Dim lvResultList As New Generic.List(Of Object)
            Dim lvTmpItem As Web.UI.WebControls.DataGridItem
            Dim lvRowChange As Boolean = False
            Dim lvDelFlag As Boolean = False
            Dim lvRowFlag As Boolean
            For Each lvTmpItem In parDataGrid.Items
                lvRowChange = False
                CollectByEntity.ClearEntityVal(parEntityObj)
                lvDelFlag = False
                If parDelCBName <> Nothing Then
                    lvDelFlag = MyExtensionsTools.ExtenBoolean.ToMyBoolean(MyWebTools.ObjCtrlTool.GetCtrlVal(lvTmpItem, parDelCBName).ToString)
                End If
                If lvDelFlag = False Then
                    For Each lvTmpCtrlCell In lvTmpItem.Controls
                        lvRowFlag = False
                        CollectByEntity.SingleData.CollectData(lvTmpCtrlCell, parEntityObj, lvRowFlag)
                        If lvRowFlag AndAlso Not lvRowChange Then lvRowChange = True
                    Next
                    If lvRowChange Then lvResultList.Add(MultipleData.DeepClone(parEntityObj))
                End If
            Next
            Return lvResultList
        End Function
        Public Shared Function CollectData(ByRef parRepeater As Web.UI.WebControls.Repeater, ByVal parEntityObj As Object) As Generic.List(Of Object)
            Return CollectData(parRepeater, parEntityObj, Nothing)
        End Function
        ''' <summary>
        ''' Follows the same per-row steps over Repeater items. Each direct child of an item is
        ''' treated as a container, so its children are read but controls at the top level of the
        ''' item template are not.
        ''' </summary>
        Public Shared Function CollectData(ByRef parRepeater As Web.UI.WebControls.Repeater, ByVal parEntityObj As Object, ByVal parDelCBName As String) As Generic.List(Of Object)
            Dim lvResultList As New Generic.List(Of Object)
            Dim lvTmpItem As Web.UI.WebControls.RepeaterItem
            Dim lvRowChange As Boolean = False
            Dim lvDelFlag As Boolean = False
            Dim lvRowFlag As Boolean
            For Each lvTmpItem In parRepeater.Items
                lvRowChange = False
                CollectByEntity.ClearEntityVal(parEntityObj)
                lvDelFlag = False
                If parDelCBName <> Nothing Then
                    lvDelFlag = MyExtensionsTools.ExtenBoolean.ToMyBoolean(MyWebTools.ObjCtrlTool.GetCtrlVal(lvTmpItem, parDelCBName).ToString)
                End If
                If lvDelFlag = False Then
                    For Each lvTmpCtrlCell In lvTmpItem.Controls
                        lvRowFlag = False
                        CollectByEntity.SingleData.CollectData(lvTmpCtrlCell, parEntityObj, lvRowFlag)
                        If lvRowFlag AndAlso Not lvRowChange Then lvRowChange = True
                    Next
                    If lvRowChange Then lvResultList.Add(MultipleData.DeepClone(parEntityObj))
                End If
            Next
            Return lvResultList
        End Function
        ''' <summary>
        ''' Fills each row's cells from the list entry at the row's ItemIndex, so the list must hold
        ''' at least as many entries as the grid has items, in item order; a shorter list throws
        ''' ArgumentOutOfRangeException.
        ''' </summary>
        Public Shared Sub SetDataToGridCtrl(ByRef parGridCtrl As Web.UI.WebControls.DataGrid, ByRef parList As Generic.List(Of Object))
            Dim lvTmpRow As Web.UI.WebControls.DataGridItem
            For Each lvTmpRow In parGridCtrl.Items
                For Each lvCtrl In lvTmpRow.Controls
                    CollectByEntity.SingleData.SetDataToCtrl(lvCtrl, parList(lvTmpRow.ItemIndex))
                Next
            Next
        End Sub
        ''' <summary>
        ''' Works like the DataGrid overload but indexes the list by RowIndex.
        ''' </summary>
        Public Shared Sub SetDataToGridCtrl(ByRef parGridCtrl As Web.UI.WebControls.GridView, ByRef parList As Generic.List(Of Object))
            Dim lvTmpRow As Web.UI.WebControls.GridViewRow
            For Each lvTmpRow In parGridCtrl.Rows
                For Each lvCtrl In lvTmpRow.Controls
                    CollectByEntity.SingleData.SetDataToCtrl(lvCtrl, parList(lvTmpRow.RowIndex))
                Next
            Next
        End Sub
        ''' <summary>
        ''' Indexes the list by ItemIndex; each child of an item is passed as a container, so only
        ''' that child's own children are filled.
        ''' </summary>
        Public Shared Sub SetDataToGridCtrl(ByRef parRepeater As Web.UI.WebControls.Repeater, ByRef parList As Generic.List(Of Object))
            Dim lvTmpRow As Web.UI.WebControls.RepeaterItem
            For Each lvTmpRow In parRepeater.Items
                For Each lvCtrl In lvTmpRow.Controls
                    CollectByEntity.SingleData.SetDataToCtrl(lvCtrl, parList(lvTmpRow.ItemIndex))
                Next
            Next
        End Sub
    End Class
    ''' <summary>
    ''' Does a linear scan of the PropertyInfo array, reading Name late-bound, and returns False for
    ''' an empty array.
    ''' </summary>
    Private Shared Function EntityNameIsExist(ByRef parArray As Array, ByVal parEntityName As String) As Boolean
        For x As Integer = 0 To parArray.Length - 1
            If parArray(x).Name = parEntityName Then Return True
        Next
        Return False
    End Function
    Private Shared Sub SetEntityVal(ByRef parEntityObj As Object, ByVal parEntityName As String, ByVal parValue As Object)
        Dim lvTmpProp As Reflection.PropertyInfo
        Dim lvPropVal As Object
        ' The first writable property with the name gets the value after
        ' BaseFun.GetObjValByEntityDataType maps it using that property, converted to its type.
        For Each lvTmpProp In parEntityObj.GetType.GetProperties()
            If lvTmpProp.CanWrite Then
                If lvTmpProp.Name = parEntityName Then
                    lvPropVal = BaseFun.GetObjValByEntityDataType(lvTmpProp, parValue)
                    ' If Convert.ChangeType cannot turn the mapped value into the property type it
                    ' throws, and the exception reaches the caller's Catch.
                    lvTmpProp.SetValue(parEntityObj, Convert.ChangeType(lvPropVal, lvTmpProp.PropertyType), Nothing)
                    Exit Sub
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Reads the property's current value, passes it with the PropertyInfo to
    ''' BaseFun.SetObjValByEntityDataType and hands the result to MyWebTools.ObjCtrlTool.SetCtrlVal.
    ''' Only the first writable property with the given name is used.
    ''' </summary>
    Private Shared Sub SetObjVal(ByRef parEntityObj As Object, ByVal parEntityName As String, ByVal parObjCtrl As Object)
        Dim lvTmpProp As Reflection.PropertyInfo
        Dim lvPropVal As Object
        Dim lvInitVal As Object
        For Each lvTmpProp In parEntityObj.GetType.GetProperties()
            If lvTmpProp.CanWrite Then
                If lvTmpProp.Name = parEntityName Then
                    lvInitVal = lvTmpProp.GetValue(parEntityObj, Nothing)
                    lvPropVal = BaseFun.SetObjValByEntityDataType(lvTmpProp, lvInitVal)
                    MyWebTools.ObjCtrlTool.SetCtrlVal(parObjCtrl, lvPropVal)
                    Exit Sub
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Sets every writable public property to Nothing; through reflection a value-type property
    ''' such as an Integer receives its default, 0. Read-only properties keep their values. The
    ''' object is changed in place even though it is passed ByVal, because only the reference is
    ''' copied.
    ''' </summary>
    Private Shared Sub ClearEntityVal(ByVal parEntityObj As Object)
        Dim lvTmpProp As Reflection.PropertyInfo
        For Each lvTmpProp In parEntityObj.GetType.GetProperties()
            If lvTmpProp.CanWrite Then lvTmpProp.SetValue(parEntityObj, Nothing, Nothing)
        Next
    End Sub
End Class
