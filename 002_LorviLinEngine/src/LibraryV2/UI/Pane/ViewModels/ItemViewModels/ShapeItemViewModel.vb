' Serves a stored shape in whichever Office host the engine runs in. Each command builds a fresh
' ShapesInserter from the cached shape and the extra stat action given at construction, then calls
' insert, insert-and-resize or master insert/remove. The first two commands also record a tracking
' action afterwards. Edit checks come from the host-specific shape actions module, and the drop
' zone is shown over the active Excel workbook, PowerPoint presentation or Word document.
Imports System.Windows.Input
Imports LorviLin.Engine.LibraryV2.Insert
Imports LorviLin.Engine.LibraryV2.Publish
Imports LorviLin.Engine.LibraryV2.Publish.Edition
Imports LorviLin.Engine.LibraryV2.Publish.PowerPointPublisher.Shape
Imports LorviLin.Engine.LibraryV2.Publish.ShapePublisher
Imports LorviLin.Engine.LibraryV2.Publish.ShapePublisher.ApplicationSpecificShapeActions
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.Shape
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.UI.WPF
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.UI.Pane.ViewModels.ItemViewModels
Friend Class ShapeItemViewModel
    Inherits ItemViewModel

    ''' <summary>
    ''' This extra stat action is handed to every ShapesInserter. The two-argument constructor
    ''' leaves it at the enum's zero value.
    ''' </summary>
    Private ReadOnly _userInsertItemExtraStat As LorviLinActions
    Protected Overrides ReadOnly Property TypeName As String = "shape"
    Protected Overrides ReadOnly Property DeleteActionType As LorviLinActions = LorviLinActions.LibDeleteShape
    Protected Overrides ReadOnly Property RenameActionType As LorviLinActions = LorviLinActions.LibRenameShape
    Protected Overrides ReadOnly Property EditActionType As LorviLinActions = LorviLinActions.ShapeEdit
    ''' <summary>
    ''' Computed on each read. If AppSpecificShapeActions is Nothing, the null-conditional returns
    ''' Nothing instead of throwing.
    ''' </summary>
    Protected Overrides ReadOnly Property EditChecks As IEngineCheckList
        Get
            Return AppSpecificShapeActionsModule.AppSpecificShapeActions?.GetEditChecks()
        End Get
    End Property
    Private ReadOnly Property CachedItem As ICache(Of IStoredShape)

    Public Overrides ReadOnly Property InsertCommand As ICommand
        Get
            ' No check list is supplied here. ClosePopupAndContextMenu is chained on through
            ' PrecededBy, so this action does not close the menu itself.
            Return New EngineActionCommand(
                Sub(forbidNextPopupFixing As Object)
                    ' The command parameter is an Object tested as a Boolean. When it is true, the
                    ' popup's next fixing attempt is forbidden before the insert.
                    If forbidNextPopupFixing Then
                        AttachedPopupWindowDisplayer.ForbidNextFixingAttempt()
                    End If
                    Dim inserter = New ShapesInserter(CachedItem, _userInsertItemExtraStat)
                    inserter.Insert()
                    ' LibInsertShape is tracked only after Insert returns, with metadata built
                    ' from the cached item. If Insert throws, no tracking happens.
                    StatsTracker.TrackSingleAction(LorviLinActions.LibInsertShape, New CachedItemMetadata(CachedItem))
                End Sub,
                $"Insert {TypeName}",
                Nothing,
                False
            ).PrecededBy(AddressOf ClosePopupAndContextMenu)
        End Get
    End Property
    Public ReadOnly Property InsertAndResizeInPowerPointCommand As ICommand
        Get
            ' Requires both constructor flags and a selected slide, because the resize path
            ' targets PowerPoint.
            Dim checks As New PowerpointEngineCheckList(True, True) With {
                .CheckForSlideSelected = True
            }

            Return New EngineActionCommand(
                Sub()
                    CloseContextMenu()
                    Dim inserter = New ShapesInserter(CachedItem, _userInsertItemExtraStat)
                    inserter.InsertAndResizeInPowerPoint()
                    ' Recorded as a slide background apply with the fixed label
                    ' InsertedAsSlideBackground, and only after the resize insert has completed.
                    StatsTracker.TrackSingleAction(LorviLinActions.PpSlideBackgroundApply, "InsertedAsSlideBackground")
                End Sub,
                $"Insert and resize {TypeName}",
                checks)
        End Get
    End Property
    Public ReadOnly Property InsertOrRemoveFromMasterCommand As ICommand
        Get
            Dim checks As New PowerpointEngineCheckList(True, True) With {
                .CheckForSlideSelected = True
            }

            Return New EngineActionCommand(
                Sub()
                    CloseContextMenu()
                    Dim inserter = New ShapesInserter(CachedItem, _userInsertItemExtraStat)
                    ' Unlike the two insert commands, no tracking call follows the master
                    ' insert/remove.
                    inserter.InsertOrRemoveFromMaster()
                End Sub,
                "Insert/Remove from master",
                checks)
        End Get
    End Property

    Public Sub New(item As ICache(Of IStoredShape), attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer, userInsertItemExtraStat As LorviLinActions)
        MyBase.New(item, attachedPopupWindowDisplayer)
        _userInsertItemExtraStat = userInsertItemExtraStat
        CachedItem = item
    End Sub
    Public Sub New(item As ICache(Of IStoredShape), attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer)
        ' Passing Nothing for the enum parameter gives its zero value.
        Me.New(item, attachedPopupWindowDisplayer, Nothing)
    End Sub
    Public Overrides Function CreateDropZone() As RectangleDropOverlay
        Dim zone As New RectangleDropOverlay
        ' When the engine is none of the three hosts, the overlay is returned without being shown.
        If Engine.IsExcel Then
            zone.Show(Engine.Excel.Application.ActiveWorkbook)
        ElseIf Engine.IsPowerPoint Then
            zone.Show(Engine.PowerPoint.Application.ActivePresentation)
        ElseIf Engine.IsWord Then
            zone.Show(Engine.Word.Application.ActiveDocument)
        End If

        Return zone
    End Function

    Public Overrides Function CreateEditor() As IStorageUnitEditor
        Dim unit = CachedItem.CachedStorageUnit
        ' The editor receives the name without its extension and the parent folder.
        Return New ShapeEditor(unit.NameWithoutExtension, unit.ParentFolderPath)
    End Function
End Class
End Namespace
