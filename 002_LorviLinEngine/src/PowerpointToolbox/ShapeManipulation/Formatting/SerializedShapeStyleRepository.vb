' Keeps an in-memory list of shape styles that mirrors what the file handler stores, and rebuilds
' the whole list after every change. The constructor, AddFrom and Delete each end in LoadStyles,
' which clears the list, refills it from LoadAll and raises Updated. Rename goes through Delete
' and AddFrom, so it is built from those same steps.
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.ShapeStyles

Namespace PowerpointToolbox.ShapeManipulation.Formatting

Public Class SerializedShapeStyleRepository
    Implements IShapeStyleRepository

    ''' <summary>
    ''' GetStyles hands out this same instance, so callers see its contents change after each
    ''' reload.
    ''' </summary>
    Private ReadOnly _styles As New List(Of IShapeStyle)
    Private ReadOnly _shapeStyleFileHandler As IShapeStyleFileHandler

    Public Event Updated As IShapeStyleRepository.UpdatedEventHandler Implements IShapeStyleRepository.Updated

    Public Sub New(shapeStyleFileHandler As IShapeStyleFileHandler)
        _shapeStyleFileHandler = shapeStyleFileHandler
        ' Updated is raised here during construction, before any handler could be attached.
        LoadStyles()
    End Sub

    Public Function GetStyles() As IReadOnlyList(Of IShapeStyle) Implements IShapeStyleRepository.GetStyles
        Return _styles
    End Function

    ''' <summary>
    ''' Stores the newStyle and reloads the styles
    ''' </summary>
    Public Sub AddFrom(newStyle As IShapeStyle) Implements IShapeStyleRepository.AddFrom
        _shapeStyleFileHandler.SaveFrom(newStyle)
        LoadStyles()
    End Sub

    Private Function Rename(style As IShapeStyle, newName As String) As IShapeStyle Implements IShapeStyleRepository.Rename
        ' The old style is deleted first, then a copy with the new name keeps data, thumbnail,
        ' team flag and position; this reloads twice, so Updated fires twice.
        Delete(style.Yield())
        Dim newStyle = New ShapeStyle(newName, style.ShapeData, style.Thumbnail, style.IsTeamStyle, style.Top, style.Left)
        AddFrom(newStyle)
        Return newStyle
    End Function

    ''' <summary>
    ''' Delete the given styles
    ''' </summary>
    ''' <returns>
    ''' The list of updated styles
    ''' </returns>
    Public Function Delete(styles As IEnumerable(Of IShapeStyle)) As List(Of IShapeStyle) Implements IShapeStyleRepository.Delete
        ' The returned list comes from the file handler, not from the reloaded _styles.
        Dim newUpdatedStyles = _shapeStyleFileHandler.DeleteStyles(styles.ToList())
        LoadStyles()
        Return newUpdatedStyles
    End Function

    Private Sub LoadStyles()
        _styles.Clear()
        _styles.AddRange(_shapeStyleFileHandler.LoadAll())
        RaiseEvent Updated()
    End Sub

End Class

End Namespace
