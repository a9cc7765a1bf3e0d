' Stand-in for the maker's MyExtensionsTools library (not available): only the members this project calls.
Imports System.Runtime.CompilerServices

Namespace MyExtensionsTools

    Public Module ExtenDate
        ''' <summary>The text as a Western date, as MyTools.DateTool.CDateToWDate gives it.</summary>
        <Extension()>
        Public Function ToMyWesternDate(ByVal parVal As String) As String
            Return MyTools.DateTool.CDateToWDate(parVal)
        End Function
    End Module

    Public Module ExtenBoolean
        ''' <summary>True for "1" and for "True" in any case, else False.</summary>
        <Extension()>
        Public Function ToMyBoolean(ByVal parVal As String) As Boolean
            Return parVal = "1" OrElse String.Equals(parVal, "True", StringComparison.OrdinalIgnoreCase)
        End Function
    End Module

End Namespace
