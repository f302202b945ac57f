Imports System.Runtime.CompilerServices
Imports Ninject.Syntax

Namespace PowerBiV2.Module
''' <summary>
''' One instance per document window of the host: resolving again while the same window is active
''' gives the same instance, another window gets its own.
''' </summary>
Public Module ActiveWindowScope
    <Extension>
    Public Function InActiveWindowScope(Of T)(binding As IBindingWhenInNamedWithOrOnSyntax(Of T)) As IBindingNamedWithOrOnSyntax(Of T)
        Return binding.InScope(Function(context) ActiveDocumentWindow())
    End Function

    ''' <summary>
    ''' The active window of the host the add-in runs in: a Word Window or a PowerPoint
    ''' DocumentWindow.
    ''' </summary>
    Friend Function ActiveDocumentWindow() As Object
        If Engine.IsWord Then Return Engine.Word.Application.ActiveWindow
        Return Engine.PowerPoint.Application.ActiveWindow
    End Function
End Module
End Namespace
