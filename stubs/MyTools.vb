' Stand-in for the maker's MyTools library (not available): only the members this project calls.
Imports System.Configuration
Imports System.Globalization

Namespace MyTools

    Public Class NumTool
        ''' <summary>Text with thousands separators, decimals kept: 1234.5 gives "1,234.5".</summary>
        Public Shared Function FormatNumberVal(ByVal parVal As Double) As String
            Return parVal.ToString("#,0.############", CultureInfo.InvariantCulture)
        End Function
    End Class

    Public Class ConfigTool
        ''' <summary>The appSettings value of the running application, Nothing when absent.</summary>
        Public Shared Function GetAppSettingVal(ByVal parKey As String) As String
            Return ConfigurationManager.AppSettings(parKey)
        End Function
    End Class

    Public Class DateTool
        ''' <summary>A Western date (a Date or its text) to ROC date text: 2015/04/27 gives "104/04/27".</summary>
        Public Shared Function WDateToCDate(ByVal parVal As Object) As String
            Dim lvDate As Date
            If TypeOf parVal Is Date Then
                lvDate = parVal
            ElseIf IsDate(parVal & "") Then
                lvDate = CDate(parVal & "")
            Else
                Return ""
            End If
            If lvDate.Year <= 1911 Then Return ""
            Return (lvDate.Year - 1911) & lvDate.ToString("/MM/dd", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>ROC date text ("104/04/27") or a Western date to Western date text "2015/04/27".</summary>
        Public Shared Function CDateToWDate(ByVal parVal As Object) As String
            Dim lvDate As Date
            Dim lvText As String = Trim(parVal & "")
            Dim lvRoc = Text.RegularExpressions.Regex.Match(lvText, "^(\d{1,3})[/.-](\d{1,2})[/.-](\d{1,2})$")
            If TypeOf parVal Is Date Then
                lvDate = parVal
            ElseIf lvRoc.Success Then
                If Not Date.TryParseExact((CInt(lvRoc.Groups(1).Value) + 1911) & "/" & lvRoc.Groups(2).Value & "/" & lvRoc.Groups(3).Value,
                                          "yyyy/M/d", CultureInfo.InvariantCulture, DateTimeStyles.None, lvDate) Then Return ""
            ElseIf IsDate(lvText) Then
                lvDate = CDate(lvText)
            Else
                Return ""
            End If
            Return lvDate.ToString("yyyy/MM/dd", CultureInfo.InvariantCulture)
        End Function
    End Class

End Namespace
