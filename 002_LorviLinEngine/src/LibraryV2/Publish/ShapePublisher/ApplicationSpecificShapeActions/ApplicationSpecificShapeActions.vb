' Supplies the host-specific parts of shape publishing behind one interface: which shapes are
' selected, which checks run before editing or adding, and what metadata is written back onto
' source shapes after storing. The module property picks the PowerPoint or Word actions according
' to the running host. The PowerPoint actions wrap the selected shapes and later write edition
' info onto them, while the Word actions read the shape range of the active window's selection and
' write nothing back.
Imports System.Runtime.CompilerServices
Imports LorviLin.Engine.LibraryV2.Publish.ShapePublisher.PowerPoint
Imports LorviLin.Engine.LibraryV2.Publish.ShapePublisher.Word
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.PowerpointToolbox.ShapeLibrary
Imports LorviLin.Engine.Tools

Namespace LibraryV2.Publish.ShapePublisher.ApplicationSpecificShapeActions
Public Module AppSpecificShapeActionsModule
    ''' <summary>
    ''' Builds a new instance on every read and returns Nothing when the host is neither PowerPoint
    ''' nor Word, so callers must handle a missing implementation.
    ''' </summary>
    Public ReadOnly Property AppSpecificShapeActions As IAppSpecificShapeActions
        Get
            If Engine.IsPowerPoint Then
                Return New PowerPointShapeActions
            ElseIf Engine.IsWord Then
                Return New WordShapeActions
            End If
            Return Nothing
        End Get
    End Property
End Module
    
Public Class PowerPointShapeActions : Implements IAppSpecificShapeActions
    
    Public Sub StoreMetaDataOnSourceShapes(shapes As List(Of IShapeWrapper), storedShapes As List(Of IStoredItem), distantStorageUnit As IStorageUnit) Implements IAppSpecificShapeActions.StoreMetaDataOnSourceShapes
        ' Shapes and stored items are paired by index, so both lists must be in the same order and
        ' shapes must have at least as many entries as storedShapes; each shape must be a
        ' PowerPointShapeWrapper or the cast fails.
        For n = 0 To storedShapes.Count - 1
            Dim storedShape = storedShapes(n)
            ' Combines the stored item's id, modification date, name and last editor with the
            ' storage unit's distant path, then saves this onto the underlying PowerPoint shape.
            Dim editionInfo = New ShapeEditionInfo(storedShape.Id, storedShape.LastModificationDate, storedShape.Name, storedShape.LastEditor, distantStorageUnit.DistantPath.PathAsString)
            editionInfo.Save(CType(shapes(n), PowerPointShapeWrapper).Shape)
        Next
    End Sub
    
    Public Function GetSelectedShapesOrThrowIfIncompatible() As List(Of IShapeWrapper) Implements IAppSpecificShapeActions.GetSelectedShapesOrThrowIfIncompatible
        Dim selectedShapes = PowerPointSelectionParser.GetRelevantAndCompatibleShapesInSelectionOrThrow
        ' Wraps each selected shape so that callers deal only with IShapeWrapper.
        Return (From shape In selectedShapes Select New PowerPointShapeWrapper(shape)).Cast(Of IShapeWrapper)().ToList
    End Function
    
    Public Function GetEditChecks() As IEngineCheckList Implements IAppSpecificShapeActions.GetEditChecks
        ' Editing requires a single shape or text, while adding below accepts a shape or text
        ' selection in general.
        Return New PowerpointEngineCheckList(True, True) With {.CheckForSingleShapeOrText = True}
    End Function
    
    Public Function GetAddChecks() As IEngineCheckList Implements IAppSpecificShapeActions.GetAddChecks
        Return New PowerpointEngineCheckList(True, True) With {.CheckForShapeOrText = True}
    End Function
End Class
    
Public Class WordShapeActions : Implements IAppSpecificShapeActions
    
    ''' <summary>
    ''' Word shapes receive no metadata after storing; the call has no effect.
    ''' </summary>
    Public Sub StoreMetaDataOnSourceShapes(shapes As List(Of IShapeWrapper), storedShapes As List(Of IStoredItem), distantStorageUnit As IStorageUnit) Implements IAppSpecificShapeActions.StoreMetaDataOnSourceShapes
        ' do nothing
    End Sub
    
    Public Function GetSelectedShapesOrThrowIfIncompatible() As List(Of IShapeWrapper) Implements IAppSpecificShapeActions.GetSelectedShapesOrThrowIfIncompatible
        Dim app = Engine.Word.Application
        Dim window = app.ActiveWindow
        Dim selection = window.Selection
        Dim shapeRange = selection.ShapeRange
        ' The parser works on the active window and the shape range of its current selection.
        Dim wordSelectionParser = New WordSelectionParser(window, shapeRange)
        Return wordSelectionParser.GetSelectedShapesOrThrow
    End Function
    
    Public Function GetEditChecks() As IEngineCheckList Implements IAppSpecificShapeActions.GetEditChecks
        ' Editing needs exactly one shape or inline shape selected; adding below needs at least
        ' one.
        Return New WordEngineCheckList(True) With {.CheckForSingleShapeOrInlineShapeSelected = True}
    End Function
    
    Public Function GetAddChecks() As IEngineCheckList Implements IAppSpecificShapeActions.GetAddChecks
        Return New WordEngineCheckList(True) With {.CheckForAtLeastOneShapeOrInlineShapeSelected = True}
    End Function
End Class
End Namespace
