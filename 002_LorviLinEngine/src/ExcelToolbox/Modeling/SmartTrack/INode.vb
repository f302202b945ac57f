Imports System.Collections.Generic

Namespace ExcelToolbox.Modeling.SmartTrack
Public Interface INode

    ReadOnly Property Icon As Icon
    ReadOnly Property DisplayName As String
    ''' <summary>
    ''' Returns the RefreshScenario that tells the tree what to redo after focusing.
    ''' </summary>
    Function Focus() As RefreshScenario

    Function Children() As IEnumerable(Of INode)

End Interface
End Namespace
