Namespace Tools.Extensions
Public Module MsoTriStateExtensions

    ''' <summary>
    ''' Convert a MsoTriState into a Boolean (corresponds to True or False)
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ToBoolean(ByVal value As Microsoft.Office.Core.MsoTriState) As Boolean
        ' Every value except msoFalse counts as True, including mixed or other non-false tri-state
        ' values.
        Return value <> Microsoft.Office.Core.MsoTriState.msoFalse
    End Function

    ''' <summary>
    ''' Conver a Boolean into a MsoTriState
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ToMsoTriState(ByVal value As Boolean) As Microsoft.Office.Core.MsoTriState
        ' True converts to -1, which equals msoTrue, and False converts to 0, which is msoFalse.
        Return CType(value, Microsoft.Office.Core.MsoTriState)
    End Function
End Module
End Namespace
