' Builds a parameterized SQL WHERE fragment from web controls that carry a WhereText field name.
' CollectWhereTextData walks a parent's controls and passes each one with a non-empty field name
' to GenWhereSql. GenWhereSql reads the control's value, type and operator, appends an " And field
' op @param" clause and adds the matching parameter. State accumulates across calls on one
' instance until Dispose resets it.
Imports MyExtensionsTools.ExtenDate
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports MyAutoDataCollection.BaseFun

Public Class CollectByWhereText
    Private strWhereText As String = ""
    Private objParams As MyDBTools.DBBaseTool.ParameterCollection
    ''' <summary>
    ''' Numbers the generated parameters and grows only when a clause is actually appended.
    ''' </summary>
    Private intAutoParamNo As Integer = 0
    Public Sub New()
        objParams = New MyDBTools.DBBaseTool.ParameterCollection
    End Sub

    ''' <summary>
    ''' A Nothing collection passed here is created on the first appended clause.
    ''' </summary>
    Public Sub New(ByRef parWhereText As String, ByRef parParams As MyDBTools.DBBaseTool.ParameterCollection)
        strWhereText = parWhereText
        objParams = parParams
    End Sub

    Public Sub New(ByRef parParams As MyDBTools.DBBaseTool.ParameterCollection)
        objParams = parParams
    End Sub

    Public ReadOnly Property WhereText() As String
        Get
            Return strWhereText
        End Get
    End Property

    Public ReadOnly Property Params() As MyDBTools.DBBaseTool.ParameterCollection
        Get
            Return objParams
        End Get
    End Property

    Public Sub CollectWhereTextData()
        ' Uses the page that handles the current HTTP request, so this overload works only inside
        ' a request served by a Page.
        CollectWhereTextData(CType(HttpContext.Current.Handler, Page))
    End Sub

    Public Sub CollectWhereTextData(ByVal parParentCtrl As Object)
        ' A Page is replaced by its HTML form object, so the loop scans the form's controls.
        If TypeOf (parParentCtrl) Is Page Then parParentCtrl = GetPageHtmlFormObj(parParentCtrl)
        Dim strFieldName As String = ""
        ' Only direct children are scanned. WhereText is read late-bound, so controls without that
        ' member throw and the empty Catch skips them.
        For Each eleCtrl In parParentCtrl.Controls
            Try
                strFieldName = eleCtrl.WhereText.ToString()
                If Not strFieldName = "" Then
                    GenWhereSql(eleCtrl)
                End If
            Catch ex As Exception
            End Try

        Next
    End Sub

    Private Sub GenWhereSql(ByRef parCtrl As Object)
        Try
            Dim objWhereOperator As MyEnumTools.EnumSQL.WhereOperatorType
            Dim objDataType As SqlDbType = SqlDbType.VarChar
            Dim strAutoParam As String = ""
            Dim strFieldName As String = parCtrl.WhereText
            Dim objVal As Object = MyWebTools.ObjCtrlTool.GetCtrlVal(parCtrl)
            Dim strFinalVal As String = ""
            Try
                ' The control names its column type as an SqlDbType member name such as "Int"; a
                ' missing member or an unknown name falls back to VarChar.
                objDataType = [Enum].Parse(GetType(SqlDbType), parCtrl.DBFieldDataType)
            Catch ex As Exception
                objDataType = SqlDbType.VarChar
            End Try
            If TypeOf (objVal) Is Boolean Then
                ' Boolean values become "1" or "0" before conversion.
                strFinalVal = GetObjValByDataType(objDataType, IIf(objVal = True, "1", "0"))
            Else
                strFinalVal = GetObjValByDataType(objDataType, objVal)
            End If
            Select Case objDataType
                Case SqlDbType.DateTime
                    ' For DateTime, the converted value is replaced by the raw value reformatted
                    ' with ToMyWesternDate.
                    strFinalVal = objVal.ToString().ToMyWesternDate()
            End Select
            ' Comparing a String to Nothing with = also matches "", so an empty or missing value
            ' adds no clause and uses no parameter number.
            If Not objVal Is Nothing And Not strFinalVal = Nothing Then
                Try
                    objWhereOperator = parCtrl.WhereOperator
                Catch ex As Exception
                    ' Without a readable WhereOperator the value 0 is used, and any operator not
                    ' listed below ends in the equality case.
                    objWhereOperator = 0
                End Try
                If objParams Is Nothing Then
                    objParams = New MyDBTools.DBBaseTool.ParameterCollection()
                End If
                intAutoParamNo += 1
                ' On a fresh instance the first clause uses @parAtuoParam1 and the second
                ' @parAtuoParam2.
                strAutoParam = "@parAtuoParam" & intAutoParamNo
                Select Case objWhereOperator
                    Case MyEnumTools.EnumSQL.WhereOperatorType.Large_And_Equal
                        strWhereText &= " And " & strFieldName & " >= " & strAutoParam
                        objParams.Add(MyDBTools.DBSQLTool.GetSqlParameter(strAutoParam, strFinalVal, objDataType))
                    Case MyEnumTools.EnumSQL.WhereOperatorType.Small_And_Equal
                        strWhereText &= " And " & strFieldName & " <= " & strAutoParam
                        objParams.Add(MyDBTools.DBSQLTool.GetSqlParameter(strAutoParam, strFinalVal, objDataType))
                    Case MyEnumTools.EnumSQL.WhereOperatorType.Large_Than
                        strWhereText &= " And " & strFieldName & " > " & strAutoParam
                        objParams.Add(MyDBTools.DBSQLTool.GetSqlParameter(strAutoParam, strFinalVal, objDataType))
                    Case MyEnumTools.EnumSQL.WhereOperatorType.Small_Than
                        strWhereText &= " And " & strFieldName & " < " & strAutoParam
                        objParams.Add(MyDBTools.DBSQLTool.GetSqlParameter(strAutoParam, strFinalVal, objDataType))
                    Case MyEnumTools.EnumSQL.WhereOperatorType.Like_AllIn
                        strWhereText &= " And " & strFieldName & " Like " & strAutoParam
                        ' The Like cases differ only in where the wildcard goes: "abc" becomes
                        ' "%abc%" here, "abc%" for Like_After_NoSpace and "%abc" for
                        ' Like_Before_NoSpace.
                        objParams.Add(MyDBTools.DBSQLTool.GetSqlParameter(strAutoParam, "%" & strFinalVal & "%", objDataType))
                    Case MyEnumTools.EnumSQL.WhereOperatorType.Like_After_NoSpace
                        strWhereText &= " And " & strFieldName & " Like " & strAutoParam
                        objParams.Add(MyDBTools.DBSQLTool.GetSqlParameter(strAutoParam, strFinalVal & "%", objDataType))
                    Case MyEnumTools.EnumSQL.WhereOperatorType.Like_Before_NoSpace
                        strWhereText &= " And " & strFieldName & " Like " & strAutoParam
                        objParams.Add(MyDBTools.DBSQLTool.GetSqlParameter(strAutoParam, "%" & strFinalVal, objDataType))
                    Case Else
                        strWhereText &= " And " & strFieldName & " = " & strAutoParam
                        objParams.Add(MyDBTools.DBSQLTool.GetSqlParameter(strAutoParam, strFinalVal, objDataType))
                End Select
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Resets the instance so the next build starts from empty text and parameter number 1; Params
    ''' returns Nothing until a clause creates a new collection.
    ''' </summary>
    Public Sub Dispose()
        intAutoParamNo = 0
        strWhereText = ""
        objParams = Nothing
    End Sub
End Class
