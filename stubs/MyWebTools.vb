' Stand-in for the maker's MyWebTools library (not available): only the members this project calls.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports MyExtensionsTools

Namespace MyWebTools

    Public Class ObjCtrlTool
        ''' <summary>The value of a standard input control; Nothing for any other control.</summary>
        Public Shared Function GetCtrlVal(ByVal parCtrl As Object) As Object
            If TypeOf parCtrl Is TextBox Then Return CType(parCtrl, TextBox).Text
            If TypeOf parCtrl Is Label Then Return CType(parCtrl, Label).Text
            If TypeOf parCtrl Is CheckBox Then Return CType(parCtrl, CheckBox).Checked
            If TypeOf parCtrl Is ListControl Then Return CType(parCtrl, ListControl).SelectedValue
            If TypeOf parCtrl Is HiddenField Then Return CType(parCtrl, HiddenField).Value
            If TypeOf parCtrl Is HtmlInputControl Then Return CType(parCtrl, HtmlInputControl).Value
            Return Nothing
        End Function

        Public Shared Function GetCtrlVal(ByVal parParent As Control, ByVal parName As String) As Object
            If parName Is Nothing Then Return Nothing
            Return GetCtrlVal(parParent.FindControl(parName))
        End Function

        Public Shared Sub SetCtrlVal(ByVal parCtrl As Object, ByVal parVal As Object)
            If TypeOf parCtrl Is TextBox Then
                CType(parCtrl, TextBox).Text = parVal & ""
            ElseIf TypeOf parCtrl Is Label Then
                CType(parCtrl, Label).Text = parVal & ""
            ElseIf TypeOf parCtrl Is CheckBox Then
                CType(parCtrl, CheckBox).Checked = CStr(parVal & "").ToMyBoolean()
            ElseIf TypeOf parCtrl Is ListControl Then
                CType(parCtrl, ListControl).SelectedValue = parVal & ""
            ElseIf TypeOf parCtrl Is HiddenField Then
                CType(parCtrl, HiddenField).Value = parVal & ""
            ElseIf TypeOf parCtrl Is HtmlInputControl Then
                CType(parCtrl, HtmlInputControl).Value = parVal & ""
            End If
        End Sub

        Public Shared Sub SetCtrlVal(ByVal parParent As Control, ByVal parName As String, ByVal parVal As Object)
            If parName Is Nothing Then Return
            SetCtrlVal(parParent.FindControl(parName), parVal)
        End Sub

        ''' <summary>A list control gets the value added to its Items; any other control is set as SetCtrlVal does.</summary>
        Public Shared Sub SetCtrlValByAddItem(ByVal parCtrl As Object, ByVal parVal As Object, ByVal parAddItem As Boolean)
            If TypeOf parCtrl Is ListControl Then
                CType(parCtrl, ListControl).Items.Add(parVal & "")
            Else
                SetCtrlVal(parCtrl, parVal)
            End If
        End Sub
    End Class

End Namespace
