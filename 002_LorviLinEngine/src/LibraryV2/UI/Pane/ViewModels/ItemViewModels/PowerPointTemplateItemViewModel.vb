' Presents a stored dynamic template deck in the library pane. Insertion wraps the single cached
' template in a one-element list for DynamicTemplateInserter, and the command is chained through
' PrecededBy with ClosePopupAndContextMenu. Renaming is not offered, the edit action type is zero
' and the edit checks have both flags off. The drop zone and the editor both work against the
' active presentation.
Imports System.Windows.Input
Imports LorviLin.Engine.LibraryV2.Insert
Imports LorviLin.Engine.LibraryV2.Publish.Edition
Imports LorviLin.Engine.LibraryV2.Publish.PowerPointPublisher.SlideDeck
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.DynamicTemplate
Imports LorviLin.Engine.LibraryV2.SubsectionMarkers
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.UI.WPF
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.UI.Pane.ViewModels.ItemViewModels
Friend Class PowerPointTemplateItemViewModel
    Inherits DeckItemViewModel

    Private ReadOnly _cachedItem As ICache(Of IStoredDynamicTemplate)
    Protected Overrides ReadOnly Property TypeName As String = "dynamic template deck"
    Protected Overrides ReadOnly Property RenameActionType As LorviLinActions = LorviLinActions.LibRenameDynamicTemplate
    Protected Overrides ReadOnly Property DeleteActionType As LorviLinActions = LorviLinActions.LibDeleteDynamicTemplate
    ''' <summary>
    ''' Set to the enum's zero value instead of a named action.
    ''' </summary>
    Protected Overrides ReadOnly Property EditActionType As LorviLinActions = 0
    Protected Overrides ReadOnly Property EditChecks As IEngineCheckList = New PowerpointEngineCheckList(False, False)

    Public Overrides ReadOnly Property InsertCommand As ICommand
        Get
            Return New EngineActionCommand(
                Sub()
                    ' The inserter takes a list, so the single template goes in as a list of one.
                    Dim inserter = New DynamicTemplateInserter(New List(Of ICache(Of IStoredDynamicTemplate)) From {_cachedItem})
                    inserter.Insert()
                End Sub,
                $"Inserting template {_cachedItem.CachedStorageUnit.DistantPath}\{_cachedItem.StoredItem.Name}",
                Nothing
            ).PrecededBy(AddressOf ClosePopupAndContextMenu)
        End Get
    End Property
    ''' <summary>
    ''' Overriding with Nothing leaves this item without a rename command.
    ''' </summary>
    Public Overrides ReadOnly Property RenameCommand As ICommand = Nothing
    Public Sub New(item As ICache(Of IStoredDynamicTemplate), attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer)
        MyBase.New(item, attachedPopupWindowDisplayer)

        ' _cachedItem holds the template-typed reference that the insert command reads.
        _cachedItem = item
    End Sub

    Public Overrides Function CreateDropZone() As RectangleDropOverlay
        Dim zone As New RectangleDropOverlay
        zone.Show(Engine.PowerPoint.Application.ActivePresentation)

        Return zone
    End Function

    Public Overrides Function CreateEditor() As IStorageUnitEditor
        ' Reads the inherited CachedItem, and passes the unit's name, its parent folder and a new
        ' SubsectionMarkersHandler to the editor.
        Dim unit = CachedItem.CachedStorageUnit
        Return New SlideDeckPresentationEditor(unit.Name, unit.ParentFolderPath, New SubsectionMarkersHandler())
    End Function
End Class
End Namespace
