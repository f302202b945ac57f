' Collects a key and value for a new tag and writes them to the given element when OK is pressed.
Imports System.Windows
Imports System.Windows.Input
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.Integrator.ShowTags.ViewModels
Public Class AddTagViewModel
    Private ReadOnly _element As TaggableElement

    Public Sub New(element As TaggableElement)
        _element = element
    End Sub

    Public Property Key As String

    Public Property Value As String


    ''' <summary>
    ''' The command parameter must be the dialog Window, which Ok closes after adding the tag.
    ''' </summary>
    Public Property OkCommand As ICommand = New ActionCommand(Sub(ac) Ok(DirectCast(ac, Window)), True, "OK")


    Private Sub Ok(tagWindow As Window)
        _element.AddTag(Key, Value)
        tagWindow.Close()
    End Sub

End Class
End Namespace
