' Stand-in for the maker's MyEnumTools library (not available): only the members this project calls.
Namespace MyEnumTools

    Public Class EnumSQL
        ''' <summary>How a search control's value is compared; 0, no member, means equals.</summary>
        Public Enum WhereOperatorType
            Large_And_Equal = 1
            Small_And_Equal = 2
            Large_Than = 3
            Small_Than = 4
            Like_AllIn = 5
            Like_After_NoSpace = 6
            Like_Before_NoSpace = 7
        End Enum
    End Class

End Namespace
