Imports System.Windows

Namespace UI.General
    ''' <summary>
    ''' Keys of the shared styles that XAML names through x:Static (see the SmartCheck pane's
    ''' dictionaries, which define them).
    ''' </summary>
    Public NotInheritable Class ResourceKeys
        Public Shared ReadOnly Property SmartCheckTreeView As New ComponentResourceKey(GetType(ResourceKeys), NameOf(SmartCheckTreeView))
        Public Shared ReadOnly Property DefaultTreeViewStyle As New ComponentResourceKey(GetType(ResourceKeys), NameOf(DefaultTreeViewStyle))
        Public Shared ReadOnly Property ClassicButton As New ComponentResourceKey(GetType(ResourceKeys), NameOf(ClassicButton))
    End Class
End Namespace
