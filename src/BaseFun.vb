''' <summary>
''' Converts values between stored form and text form, choosing the conversion from a target type: a
''' DataColumn's DataType, a SqlDbType, or a reflected property's type. The Set methods return text,
''' passing numbers through MyTools.NumTool.FormatNumberVal and dates through a DateTool conversion.
''' The Get methods strip thousands separators from numbers and convert dates back, returning
''' DBNull.Value or Nothing for missing input. Type names are matched as strings, so any unmatched
''' type passes the value through unchanged. GetPageHtmlFormObj separately finds the HtmlForm among
''' a control's children.
''' </summary>
Public Class BaseFun

    Public Enum DataType
        [Boolean] = 1
        [Byte] = 2
        [Char] = 3
        DateTime = 4
        [Decimal] = 5
        [Double] = 6
        [Int16] = 7
        [Int32] = 8
        [Int64] = 9
        [SByte] = 10
        [Single] = 11
        [String] = 12
        TimeSpan = 13
        [UInt16] = 14
        [UInt32] = 15
        [UInt64] = 16
    End Enum

#Region "数据类型"
    ''' <summary>
    ''' 获取数据
    ''' </summary>
    ''' <param name="parObjCol"></param>
    ''' <param name="parObjVal"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SetObjValByColDataType(ByRef parObjCol As DataColumn, ByRef parObjVal As Object)
        ' Nothing, DBNull and any value whose string form is empty all return an empty string. Or
        ' does not short-circuit, but concatenating Nothing with "" yields "", so the test still
        ' holds for Nothing.
        If IsDBNull(parObjVal) Or parObjVal Is Nothing OrElse parObjVal & "" = "" Then
            Return ""
        End If
        ' The column type's short name is compared as text with enum member names; for example, an
        ' Int32 column has Name "Int32", which equals DataType.Int32.ToString. Byte, SByte and
        ' Char are not in the numeric list, so they fall to Case Else.
        Select Case parObjCol.DataType.Name
            Case BaseFun.DataType.Decimal.ToString, BaseFun.DataType.Double.ToString, BaseFun.DataType.Int16.ToString, BaseFun.DataType.Int32.ToString, BaseFun.DataType.Int64.ToString, BaseFun.DataType.Single.ToString _
            , BaseFun.DataType.UInt16.ToString, BaseFun.DataType.UInt32.ToString, BaseFun.DataType.UInt64.ToString
                ' Val reads only the leading number of the text and yields a Double; text with no
                ' leading number gives 0.
                Return MyTools.NumTool.FormatNumberVal(Val(parObjVal & ""))
            Case BaseFun.DataType.DateTime.ToString, BaseFun.DataType.TimeSpan.ToString
                ' DateFormatType is read from app settings on every call. Only 2 picks
                ' CDateToWDate; 1, any other value, and a missing setting (whose Val is 0) all use
                ' WDateToCDate.
                Dim _intDateType As Integer = Val(MyTools.ConfigTool.GetAppSettingVal("DateFormatType") & "")
                Select Case _intDateType
                    Case 1
                        Return MyTools.DateTool.WDateToCDate(parObjVal)
                    Case 2
                        Return MyTools.DateTool.CDateToWDate(parObjVal)
                    Case Else
                        Return MyTools.DateTool.WDateToCDate(parObjVal)
                End Select
            ' Boolean returns the value unchanged, exactly as Case Else does.
            Case BaseFun.DataType.Boolean.ToString
                Return parObjVal
            Case Else
                Return parObjVal
        End Select
    End Function
    ''' <summary>
    ''' 获取数据
    ''' </summary>
    ''' <param name="parObjCol"></param>
    ''' <param name="parObjVal"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetObjValByColDataType(ByRef parObjCol As DataColumn, ByRef parObjVal As Object)
        Dim _strCalVal As String
        Dim _strDateVal As String
        ' Empty input yields DBNull.Value here, where SetObjValByColDataType yields an empty
        ' string.
        If IsDBNull(parObjVal) Or parObjVal Is Nothing OrElse parObjVal & "" = "" Then
            Return DBNull.Value
        End If
        Select Case parObjCol.DataType.Name
            Case BaseFun.DataType.Decimal.ToString, BaseFun.DataType.Double.ToString, BaseFun.DataType.Int16.ToString, BaseFun.DataType.Int32.ToString, BaseFun.DataType.Int64.ToString, BaseFun.DataType.Single.ToString _
                , BaseFun.DataType.UInt16.ToString, BaseFun.DataType.UInt32.ToString, BaseFun.DataType.UInt64.ToString
                ' Commas are stripped before Val, so "1,234.5" gives 1234.5; without this step,
                ' Val would stop at the comma and give 1.
                _strCalVal = Replace(parObjVal & "", ",", "")
                If _strCalVal = "" Then
                    Return DBNull.Value
                Else
                    Return Val(_strCalVal & "")
                End If
            Case BaseFun.DataType.DateTime.ToString, BaseFun.DataType.TimeSpan.ToString
                ' Dates always go through CDateToWDate here, whatever DateFormatType says, and an
                ' empty result becomes DBNull.Value.
                _strDateVal = MyTools.DateTool.CDateToWDate(parObjVal)
                If _strDateVal & "" = "" Then
                    Return DBNull.Value
                Else
                    Return _strDateVal
                End If
            Case BaseFun.DataType.Boolean.ToString
                Return parObjVal
            Case Else
                Return parObjVal
        End Select
    End Function
#End Region


#Region "获取数据"
    ''' <summary>
    ''' 获取数据
    ''' </summary>
    ''' <param name="parDataType"></param>
    ''' <param name="parObjVal"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetObjValByDataType(parDataType As SqlDbType, ByRef parObjVal As Object)
        Dim _objVal

        ' Empty input returns an empty string here and not DBNull; the caller adds no search term
        ' for it.
        If IsDBNull(parObjVal) Or parObjVal Is Nothing OrElse parObjVal & "" = "" Then
            _objVal = ""
        Else
            Select Case parDataType
                Case SqlDbType.BigInt, SqlDbType.Decimal, SqlDbType.Float, SqlDbType.Int, SqlDbType.Money, SqlDbType.Real, SqlDbType.SmallInt, SqlDbType.SmallMoney _
                    , SqlDbType.TinyInt
                    ' The value becomes a SQL parameter, so thousands separators are removed and
                    ' none are added: "1,000" gives 1000.
                    _objVal = Val(Replace(parObjVal & "", ",", ""))
                Case SqlDbType.DateTime, SqlDbType.SmallDateTime, SqlDbType.Date, SqlDbType.DateTime2
                    ' Same DateFormatType rule as in SetObjValByColDataType: only 2 picks
                    ' CDateToWDate.
                    Dim _intDateType As Integer = Val(MyTools.ConfigTool.GetAppSettingVal("DateFormatType") & "")
                    Select Case _intDateType
                        Case 1
                            _objVal = MyTools.DateTool.WDateToCDate(parObjVal)
                        Case 2
                            _objVal = MyTools.DateTool.CDateToWDate(parObjVal)
                        Case Else
                            _objVal = MyTools.DateTool.WDateToCDate(parObjVal)
                    End Select
                Case Else
                    _objVal = parObjVal
            End Select
        End If
        Return _objVal
    End Function
#End Region

#Region "获取数据"
    ''' <summary>
    ''' 获取数据
    ''' </summary>
    ''' <param name="parPInfor"></param>
    ''' <param name="parObjVal"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetObjValByEntityDataType(ByRef parPInfor As System.Reflection.PropertyInfo, ByRef parObjVal As Object)
        Dim _strCalVal As String
        Dim _strDateVal As String
        ' Matching uses the lower-cased PropertyType.Name. A Nullable(Of T) property has the Name
        ' Nullable`1, so it falls to Case Else and passes through unchanged.
        Select Case LCase(parPInfor.PropertyType.Name)
            Case LCase("Integer"), LCase("Int16"), LCase("Int32"), LCase("Int64"), LCase("Double"), LCase("Decimal")
                ' Nothing stays Nothing, but an empty string reaches Val and becomes 0.
                If parObjVal Is Nothing Then
                    Return Nothing
                Else
                    _strCalVal = Replace(parObjVal & "", ",", "")
                    Return Val(_strCalVal)
                End If
            Case LCase("Date"), LCase("DateTime")
                ' Concatenating with "" turns Nothing into an empty string before the DateTool
                ' call.
                _strDateVal = MyTools.DateTool.CDateToWDate(parObjVal & "")
                Return _strDateVal
            Case Else
                Return parObjVal
        End Select
    End Function

    ''' <summary>
    ''' 设置获取数据
    ''' </summary>
    ''' <param name="parPInfor"></param>
    ''' <param name="parObjVal"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Public Shared Function SetObjValByEntityDataType(ByRef parPInfor As System.Reflection.PropertyInfo, ByRef parObjVal As Object)
        ' Mirrors GetObjValByEntityDataType with the opposite conversions: numbers become
        ' formatted text and dates go through WDateToCDate, with no DateFormatType lookup.
        Select Case LCase(parPInfor.PropertyType.Name)
            Case LCase("Integer"), LCase("Int16"), LCase("Int32"), LCase("Int64"), LCase("Double"), LCase("Decimal")
                ' Nothing becomes an empty string here, whereas GetObjValByEntityDataType returns
                ' Nothing for it.
                If parObjVal Is Nothing Then
                    Return ""
                Else
                    Return MyTools.NumTool.FormatNumberVal(Val(parObjVal & ""))
                End If
            Case LCase("Date"), LCase("DateTime")
                Return MyTools.DateTool.WDateToCDate(parObjVal & "")
            Case Else
                Return parObjVal
        End Select
    End Function

#End Region

#Region "HTML页面表单"
    ''' <summary>
    ''' 获取页面的主表单
    ''' </summary>
    ''' <param name="parCtrl"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetPageHtmlFormObj(ByRef parCtrl)

        Try
            ' Child index 3 is checked first. If there are fewer than four children, the indexer
            ' throws and the empty Catch moves on to the scan below.
            If TypeOf parCtrl.Controls(3) Is System.Web.UI.HtmlControls.HtmlForm Then
                Return parCtrl.Controls(3)
            End If
        Catch ex As Exception

        End Try

        ' Only direct children are scanned, so a form nested deeper is not found.
        For Each ctrl In parCtrl.Controls
            Try
                If TypeOf ctrl Is System.Web.UI.HtmlControls.HtmlForm Then
                    Return ctrl
                End If
            Catch ex As Exception

            End Try
        Next
        ' When no HtmlForm is found, the control passed in is returned itself.
        Return parCtrl
    End Function
#End Region
End Class
