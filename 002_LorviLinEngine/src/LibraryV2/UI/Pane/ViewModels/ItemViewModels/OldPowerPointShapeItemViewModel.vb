' Serves a stored PowerPoint shape as a pane item through the older inserter. Three commands each
' create a fresh OldPowerPointShapesInserter over the same cached shape and call one of its entry
' points: plain insert, insert-and-resize, or insert/remove on the master. The type name, tracking
' actions and edit checks feed the inherited rename, delete and edit flow. CreateDropZone targets
' the active presentation and CreateEditor returns a shape presentation editor.
Imports System.Windows.Input
Imports LorviLin.Engine.LibraryV2.Insert
Imports LorviLin.Engine.LibraryV2.Publish
Imports LorviLin.Engine.LibraryV2.Publish.Edition
Imports LorviLin.Engine.LibraryV2.Publish.PowerPointPublisher.Shape
Imports LorviLin.Engine.LibraryV2.Storage
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Shape
Imports LorviLin.Engine.LibraryV2.Storage.Shape
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.UI.WPF
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.UI.Pane.ViewModels.ItemViewModels
Friend Class OldPowerPointShapeItemViewModel
    Inherits ItemViewModel

    Protected Overrides ReadOnly Property TypeName As String = "shape"
    Protected Overrides ReadOnly Property DeleteActionType As LorviLinActions = LorviLinActions.LibDeleteShape
    Protected Overrides ReadOnly Property RenameActionType As LorviLinActions = LorviLinActions.LibRenameShape
    Protected Overrides ReadOnly Property EditActionType As LorviLinActions = LorviLinActions.ShapeEdit
    ''' <summary>
    ''' Editing requires the shape-or-text check. The list is created once with the instance, not on
    ''' each read.
    ''' </summary>
    Protected Overrides ReadOnly Property EditChecks As IEngineCheckList = New PowerpointEngineCheckList(True, False) With {
        .CheckForShapeOrText = True
    }
    Private ReadOnly Property CachedItem As ICache(Of IPowerpointStoredShape)

    Public Overrides ReadOnly Property InsertCommand As ICommand
        Get
            ' Plain insert passes Nothing as its check list, unlike the other two commands, and
            ' its action takes the command parameter.
            Return New EngineActionCommand(
                Sub(forbidNextPopupFixing As Object)
                    ' The parameter arrives as an Object and is tested as a Boolean. When it is
                    ' true, the popup's next fixing attempt is forbidden before the menu closes
                    ' and the shape is inserted.
                    If forbidNextPopupFixing Then
                        AttachedPopupWindowDisplayer.ForbidNextFixingAttempt()
                    End If

                    CloseContextMenu()
                    Dim inserter = New OldPowerPointShapesInserter(CachedItem)
                    inserter.Insert()
                End Sub,
                $"Insert {TypeName}",
                Nothing,
                False)
        End Get
    End Property
    ''' <summary>
    ''' Insert-and-resize sets both constructor flags and adds the shape-or-text check. A new check
    ''' list and command are built on every read.
    ''' </summary>
    Public ReadOnly Property InsertAndResize As ICommand
        Get
            Dim checks As New PowerpointEngineCheckList(True, True) With {
                .CheckForShapeOrText = True
            }

            Return New EngineActionCommand(
                Sub()
                    CloseContextMenu()
                    Dim inserter = New OldPowerPointShapesInserter(CachedItem)
                    inserter.InsertAndResizeInPowerPoint()
                End Sub,
                $"Insert and resize {TypeName}",
                checks)
        End Get
    End Property
    ''' <summary>
    ''' Insert/remove from master checks that a slide is selected instead of checking for a shape or
    ''' text.
    ''' </summary>
    Public ReadOnly Property InsertOrRemoveFromMaster As ICommand
        Get
            Dim checks As New PowerpointEngineCheckList(True, True) With {
                .CheckForSlideSelected = True
            }

            Return New EngineActionCommand(
                Sub()
                    CloseContextMenu()
                    Dim inserter = New OldPowerPointShapesInserter(CachedItem)
                    inserter.InsertOrRemoveFromMaster()
                End Sub,
                "Insert/Remove from master",
                checks)
        End Get
    End Property
    Public Sub New(item As ICache(Of IPowerpointStoredShape), attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer)
        MyBase.New(item, attachedPopupWindowDisplayer)

        ' The item is kept under its PowerPoint shape type so that the commands and CreateEditor
        ' can use it without casting the base item.
        CachedItem = item
    End Sub

    Public Overrides Function CreateDropZone() As RectangleDropOverlay
        Dim zone As New RectangleDropOverlay
        zone.Show(Engine.PowerPoint.Application.ActivePresentation)

        Return zone
    End Function

    Public Overrides Function CreateEditor() As IStorageUnitEditor
        Dim unit = CachedItem.CachedStorageUnit
        ' Passes unit.Name rather than NameWithoutExtension, together with the parent folder.
        Return New ShapePresentationEditor(unit.Name, unit.ParentFolderPath)
    End Function
End Class
End Namespace
