' Maps a three-state chart element visibility to and from Boolean. ToBoolean treats
' PreserveExcelDefaultVisibility as False, and FromBoolean never returns it.
Namespace Excel.Charts.SmartFormat
Public Module ChartElements

    Public Enum ChartElementVisibility
        PreserveExcelDefaultVisibility = 0
        ForceVisible = 1
        ForceHidden = -1
    End Enum

    Public Function ToBoolean(chartElementVisibility As ChartElementVisibility) As Boolean
        Return chartElementVisibility = ChartElementVisibility.ForceVisible
    End Function

    Public Function FromBoolean(value As Boolean) As ChartElementVisibility
        Return CType(If(value, 1, -1), ChartElementVisibility)
    End Function

End Module
End Namespace
