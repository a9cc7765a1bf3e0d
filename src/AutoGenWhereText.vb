''' <summary>
''' Wraps CollectByWhereText in one call: conditions built from form controls are appended to the
''' given WHERE text and parameter collection, and both are handed back through the ByRef arguments.
''' </summary>
Public Class AutoGenWhereText
    
    Public Shared Sub GetWhereText(ByRef parWhereText As String, ByRef parParams As MyDBTools.DBBaseTool.ParameterCollection)
        Dim objAuto As New CollectByWhereText(parWhereText, parParams)
        With objAuto
            .CollectWhereTextData()
            parWhereText = .WhereText
            parParams = .Params
            ' Results are copied out before Dispose, because Dispose clears the text and drops the
            ' collection reference.
            .Dispose()
        End With
    End Sub

    Public Shared Sub GetWhereText(ByRef parParent As Object, ByRef parWhereText As String, ByRef parParams As MyDBTools.DBBaseTool.ParameterCollection)
        Dim objAuto As New CollectByWhereText(parWhereText, parParams)
        With objAuto
            .CollectWhereTextData(parParent)
            parWhereText = .WhereText
            parParams = .Params
            .Dispose()
        End With
    End Sub
End Class
