Imports System.Collections.Generic

Namespace ExcelToolbox.Modeling.SmartTrack
Public Interface INode

    ReadOnly Property Icon As Icon
    ReadOnly Property DisplayName As String
    ''' <summary>The node's formula as Excel shows it; Nothing when the node has none.</summary>
    ReadOnly Property DisplayFormula As String
    ReadOnly Property DisplayAddress As String
    ReadOnly Property DisplayValue As NodeValue
    ''' <summary>Where the node's text stands in its parent's formula; Nothing for a root or a placeholder.</summary>
    ReadOnly Property PositionInParentFormula As SubStringPosition
    ''' <summary>
    ''' Returns the RefreshScenario that tells the tree what to redo after focusing.
    ''' </summary>
    Function Focus() As RefreshScenario

    Function Children() As IEnumerable(Of INode)

End Interface
End Namespace
