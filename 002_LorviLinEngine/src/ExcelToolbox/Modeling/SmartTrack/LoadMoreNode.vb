' Provides the inert "..." row appended to a child list that was cut off at a limit. It has no
' icon, formula, name or position, and it returns an empty value. Focusing it requests no refresh,
' and Children returns Nothing rather than an empty list, so callers must allow for that.
Namespace ExcelToolbox.Modeling.SmartTrack

    Public Class LoadMoreNode
        Implements INode

        Private ReadOnly Property INode_PositionInParentFormula As SubStringPosition Implements INode.PositionInParentFormula
            Get
                Return Nothing
            End Get
        End Property

        Private ReadOnly Property Icon As Icon Implements INode.Icon
            Get
                Return Icon.None
            End Get
        End Property

        Private ReadOnly Property DisplayFormula As String Implements INode.DisplayFormula
            Get
                Return Nothing
            End Get
        End Property

        Private ReadOnly Property DisplayAddress As String Implements INode.DisplayAddress
            Get
                Return "..."
            End Get
        End Property

        Private ReadOnly Property DisplayValue As NodeValue Implements INode.DisplayValue
            Get
                ' A new empty value is returned on each read, so nothing is shared between reads.
                Return New NodeValue()
            End Get
        End Property

        Private ReadOnly Property DisplayName As String Implements INode.DisplayName
            Get
                Return Nothing
            End Get
        End Property

        Private Function Focus() As RefreshScenario Implements INode.Focus
            Return RefreshScenario.Nothing
        End Function

        Public Function Children() As IEnumerable(Of INode) Implements INode.Children
            ' Nothing rather than an empty list signals that this row cannot be expanded.
            Return Nothing
        End Function
    End Class

End Namespace
