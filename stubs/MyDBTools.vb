' Stand-in for the maker's MyDBTools library (not available): only the members this project calls.
Imports System.Data.SqlClient

Namespace MyDBTools

    Public Class DBBaseTool
        ''' <summary>The parameters of one SQL text.</summary>
        Public Class ParameterCollection
            Inherits List(Of SqlParameter)
        End Class
    End Class

    Public Class DBSQLTool
        Public Shared Function GetSqlParameter(ByVal parName As String, ByVal parVal As Object, ByVal parType As SqlDbType) As SqlParameter
            Dim lvParam As New SqlParameter(parName, parType)
            lvParam.Value = parVal
            Return lvParam
        End Function
    End Class

End Namespace
