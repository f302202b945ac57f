' Lists the tag holders of the current PowerPoint selection and offers commands to close the
' window, copy or delete one element's tags, or add a tag. The constructor subscribes to the
' selection-change event and also runs the handler once, so the list is filled before any
' selection changes. Each command casts its parameter to the type it needs, so bindings must pass
' exactly that type.
Imports System.Windows
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.Integrator.ShowTags.ViewModels

    Public Class ShowTagsWindowViewModel
        Inherits NotifyPropertyChangedBase

        Public Property TaggableElements As List(Of TaggableElement)

        Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application

        Public ReadOnly Property WindowCloseCommand As ICommand

        Public ReadOnly Property DeleteAllTagsCommand As ICommand

        Public ReadOnly Property CopyTagsCommand As ICommand

        Public ReadOnly Property AddTagCommand As ICommand

        ''' <summary>
        ''' Lists the tags of what is selected, and lists them again at each change of selection.
        ''' </summary>
        Public Sub New(application As Microsoft.Office.Interop.PowerPoint.Application)
            _application = application
            ' The parameter must be the window to close; anything else makes the cast throw.
            WindowCloseCommand = New ActionCommand(Sub(window) DirectCast(window, Window).Close(), True, "Show tags close")
            DeleteAllTagsCommand = New ActionCommand(Sub(element) DeleteAllTags(DirectCast(element, TaggableElement)), True, "Show tags delete all")
            CopyTagsCommand = New ActionCommand(Sub(element) CopyTags(DirectCast(element, TaggableElement)), True, "Show tags copy")
            ' Unlike the other commands, this one takes a multi-binding value: an object array
            ' holding the element first and the owner window last.
            AddTagCommand = New ActionCommand(AddressOf OpenAddDialogFromMultibindingObject, True, "Show tags add")
            AddHandler _application.WindowSelectionChange, AddressOf OnSelectionChanged
            OnSelectionChanged(_application.TryGetSelection())
        End Sub

        Private Sub OpenAddDialogFromMultibindingObject(obj As Object)
            Dim values = DirectCast(obj, Object())
            Dim element = DirectCast(values.First(), TaggableElement)
            Dim ownerWindow = DirectCast(values.Last(), Window)
            OpenAddDialog(element, ownerWindow)
        End Sub

        Private Shared Sub OpenAddDialog(element As TaggableElement, window As Window)
            Dim addTagWindow As New Views.AddTagWindow(New ViewModels.AddTagViewModel(element))
            addTagWindow.ShowDialogWithOwner(window)
        End Sub

        Private Shared Sub DeleteAllTags(taggableElement As TaggableElement)
            taggableElement.DeleteAllTags()
        End Sub

        Private Shared Sub CopyTags(taggableElement As TaggableElement)
            Dim s = taggableElement.GetWholeString()
            Clipboard.SetText(s)
        End Sub

        Private Shared Function TagsToTaggableElements(tags As Dictionary(Of String, Microsoft.Office.Interop.PowerPoint.Tags)) As List(Of TaggableElement)
            ' Builds one element per dictionary key, paired with that key's Tags collection.
            Return tags.Keys.Select(Function(key) New TaggableElement(key, tags(key))).ToList()
        End Function

        Private Sub OnSelectionChanged(sel As Microsoft.Office.Interop.PowerPoint.Selection)
            ' The list is replaced, not changed in place, so the explicit notification below is
            ' what makes bound views show the new elements.
            TaggableElements = TagsToTaggableElements(TagsRetriever.GetTagsForSelection(_application, sel))
            NotifyPropertyChanged("TaggableElements")
        End Sub

    End Class

End Namespace
