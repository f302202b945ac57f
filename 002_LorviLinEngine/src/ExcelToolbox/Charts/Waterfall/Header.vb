' Builds column header text as "Col id.index.name" from parts stored by chained setters that each
' return the same instance. The shared prefix helper gives the text that every such header with
' that column id starts with.
Namespace ExcelToolbox.Charts.Waterfall
    Friend Class Header
        Private Const ColumnHeaderIdsFormat As String = "Col {0}.{1}"
        Private Const ColumnHeaderFormat As String = "Col {0}.{1}.{2}"

        Private _columnId As String
        Private _currentDynamicSeriesIndex As String
        Private _friendlyName As String

        Friend Function WithColumnId(ByVal columnId As String) As Header
            _columnId = columnId
            Return Me
        End Function

        Friend Function WithDynamicSeriesIndex(ByVal currentSeriesIndex As String) As Header
            _currentDynamicSeriesIndex = currentSeriesIndex
            Return Me
        End Function

        Friend Function WithFriendlyName(ByVal friendlyName As String) As Header
            _friendlyName = friendlyName
            Return Me
        End Function

        Friend Function GetHeader() As String
            ' Any part not yet set is Nothing and formats as empty text.
            Return String.Format(ColumnHeaderFormat, _columnId, _currentDynamicSeriesIndex, _friendlyName)
        End Function

        Friend Shared Function GetHeaderBeginning(ByVal columnId As String) As String
            ' Passing an empty second part leaves a trailing dot. For example, "7" gives "Col 7.",
            ' which "Col 7.2.Sales" starts with and "Col 71.2.Sales" does not.
            Return String.Format(ColumnHeaderIdsFormat, columnId, String.Empty)
        End Function
    End Class
End Namespace
