' Manages PowerPoint table styles: listing, applying, renaming, deleting and capturing them from a
' selected table, with storage handled by an injected repository. Repository Updated events are
' re-raised as TableStylesUpdated so consumers can refresh. Applying a style first runs selection
' checks, then styles every selected table, or inserts and styles a sample table when nothing is
' selected. Capturing a style requires a single selected table and builds a TableStyle through a
' tree of creators that share one color creator. New style names come from a validated input box
' whose default avoids existing names.
Imports System.Runtime.InteropServices
Imports LorviLin.Common.Language
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles
Imports LorviLin.Engine.Tools
Imports LorviLin.Common.PathAndNameValidation
Imports LorviLin.Engine.Tools.UI.Validation
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Input
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Stats.Tracking
Imports LorviLin.Common.Config
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Creators
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.ShapeInserter

Namespace PowerPoint.ShapeManipulation.TableStyles
Public Class TableStyleService
    Implements ITableStyleService


    Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application

    ''' <summary>
    ''' WithEvents lets OnTableStyleUpdated subscribe to the repository's Updated event through
    ''' Handles; assigning this field in the constructor is what attaches that handler.
    ''' </summary>
    Private WithEvents _tableStyleRepository As ITableStyleRepository


    Sub New(ByVal application As Microsoft.Office.Interop.PowerPoint.Application, ByVal tableStyleRepository As ITableStyleRepository)
        Me._application = application
        Me._tableStyleRepository = tableStyleRepository
    End Sub



#Region "Table Styles"

    Public Function GetTableStyles() As List(Of TableStyle) Implements ITableStyleService.GetTableStyles
        Return Me._tableStyleRepository.GetStyles
    End Function

    Public Event TableStylesUpdated() Implements ITableStyleService.TableStylesUpdated

    Private Sub OnTableStyleUpdated() Handles _tableStyleRepository.Updated
        RaiseEvent TableStylesUpdated()
    End Sub

    Public Sub ApplyTableStyle(tableStyle As TableStyle) Implements ITableStyleService.ApplyTableStyle

        Dim checks = New PowerpointEngineCheckList(True, True) With {
            .CheckForSlideSelected = True}

        Dim checkResult = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Me._application, checks, True)

        ' When a check fails, PerformChecksAndDisplayUserMessages has already told the user why,
        ' so the method just returns.
        If Not checkResult.CheckResult Then Exit Sub

        ApplyTableStyle(checkResult.Selection, tableStyle)

    End Sub

    ''' <summary>
    ''' This overload skips the checklist, so callers that already hold a Selection can apply a
    ''' style directly.
    ''' </summary>
    Friend Sub ApplyTableStyle(selection As Microsoft.Office.Interop.PowerPoint.Selection, tableStyle As TableStyle)

        'If nothing is selected, try to insert a table and apply the style
        Dim selectionShapes = selection.SaferShapes

        'No shapes -> Insert a shape and apply the selected design
        If Not selectionShapes.Any
            ' An empty selection inserts a sample table instead; if that insert fails, nothing is
            ' styled and no usage is tracked.
            Dim insertTableResult = InsertSampleTable(tableStyle)
            If insertTableResult = ITableStyleService.InsertSampleTableResult.FailedToInsertSampleTable Then
                Exit Sub
            End If

            StatsTracker.TrackSingleAction(LorviLinActions.PPTTableStylesApplied)

            Exit Sub
        End If

        ' Non-table shapes in a mixed selection are ignored; only a selection with no tables at
        ' all raises an error.
        Dim supportedShapes = selectionShapes.Where(Function(shape) shape.IsTable).ToList

        If Not supportedShapes.Any Then
            ' The message is formatted with the style name so the user sees which style could not
            ' be applied.
            Throw New ErrorMessageException(String.Format(Messages.PowerPoint.ShapeManipulation.Formatting.CouldNotApplyStyle, tableStyle.Name))
        End If

        supportedShapes.ForEach(Sub(t) tableStyle.ApplyTo(t))

        StatsTracker.TrackSingleAction(LorviLinActions.PPTTableStylesApplied)
    End Sub


    Public Function InsertSampleTable(tableStyle As TableStyle) As ITableStyleService.InsertSampleTableResult Implements ITableStyleService.InsertSampleTable
        ' TryInsertSampleElement returns Nothing when no table could be inserted, which maps to
        ' FailedToInsertSampleTable.
        Dim tableInserter As New TableInserter()

        'On teste s'il y a de la place pour inserer
        Dim insertedTable = tableInserter.TryInsertSampleElement()

        'If no table was inserted, do not continue
        If insertedTable Is Nothing Then
            Return ITableStyleService.InsertSampleTableResult.FailedToInsertSampleTable
        End If

        tableStyle.ApplyTo(insertedTable)

        Return ITableStyleService.InsertSampleTableResult.Ok
    End Function

    Public Sub Rename(oldName As String, newName As String) Implements ITableStyleService.Rename

        ' First throws if no stored style has oldName, before anything is deleted.
        Dim style = (From t In Me._tableStyleRepository.GetStyles Where t.Name = oldName).First
        Me._tableStyleRepository.Delete(oldName)

        ' The renamed style keeps the original DTO, team flag and thumbnail; only the name
        ' changes.
        Dim renamedStyle = New TableStyle(style.SerializableTableStyleDTO, newName, style.IsTeamStyle, style.Thumbnail)
        Me._tableStyleRepository.Add(renamedStyle)
    End Sub

    Public Sub Delete(name As String) Implements ITableStyleService.Delete
        Me._tableStyleRepository.Delete(name)
    End Sub

    Public Sub ReplaceTableStyleWithSelectedTable(name As String) Implements ITableStyleService.ReplaceTableStyleWithSelectedTable
        ' Create a new table style from the selection with the same name
        Dim tableStyle = TryCreateTableStyleFromSelection(name)
        ' The new style is built before the old one is deleted, so a failed check or a non-table
        ' selection leaves the existing style in place.
        If tableStyle Is Nothing Then Exit Sub

        ' Delete the existing style
        Me._tableStyleRepository.Delete(name)

        ' Save it
        Me._tableStyleRepository.Add(tableStyle)
    End Sub

    Public Sub CreateTableStyleFromSelection(tableStyleName As String) Implements ITableStyleService.CreateTableStyleFromSelection
        Dim tableStyle = TryCreateTableStyleFromSelection(tableStyleName)
        If tableStyle Is Nothing Then Exit Sub
        Me._tableStyleRepository.Add(tableStyle)
    End Sub

    Private Function TryCreateTableStyleFromSelection(name As String) As TableStyle
        ' Unlike applying, capturing needs exactly one shape or text selection, since a single
        ' table is the style source.
        Dim checks = New PowerpointEngineCheckList(True, False) With {.CheckForSlideSelected = True, .CheckForSingleShapeOrText = True}

        Dim checkResult = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Me._application, checks, True)

        If Not checkResult.CheckResult Then Return Nothing
        Dim shape = checkResult.SelectedShapes.ToList.First
        ' A single non-table shape yields Nothing, so callers store nothing.
        If Not shape.IsTable Then Return Nothing

        Return CreateTableStyle(shape, name)
    End Function

    Private Shared Function CreateTableStyle(shape As Microsoft.Office.Interop.PowerPoint.Shape, name As String) As TableStyle
        Dim colorCreator As New ColorStyleCreator
        Dim borderCreator As New BorderStyleCreator(colorCreator)
        Dim fillCreator As New FillStyleCreator(colorCreator)
        Dim alignmentCreator As New AlignmentStyleCreator
        Dim marginCreator As New MarginStyleCreator()
        Dim dummyMarginCreator As New DummyMarginStyleCreator()


        ' The two row creators differ only in their margin creator: the first uses
        ' MarginStyleCreator, the second DummyMarginStyleCreator. Color, border, fill and
        ' alignment creators are single instances shared across the tree.
        Dim creator As New TableStyleCreator(
            New RowStyleCreator(New CellStyleCreator(New FontStyleCreator(colorCreator), borderCreator, fillCreator, alignmentCreator, marginCreator), borderCreator),
            New RowStyleCreator(New CellStyleCreator(New FontStyleCreator(colorCreator), borderCreator, fillCreator,
                alignmentCreator, dummyMarginCreator), borderCreator), New TableStyleThumbnailCreator(), fillCreator)

        Return creator.CreateFrom(shape, name)
    End Function

    Public Function GetStyleNameFromUser() As String Implements ITableStyleService.GetStyleNameFromUser
        Dim inputBox = LorviLinTheme.Windows.Input.InputBox.CreateFrom(Messages.PowerPoint.ShapeManipulation.ShapeStyles.AddTableStyleTitle,
                                                         Messages.PowerPoint.ShapeManipulation.ShapeStyles.AddTableStyle,
                                                            GetRuleSet(Me._tableStyleRepository), GetStartValue(Me._tableStyleRepository), 0, Nothing)

        ' Passing Nothing as owner shows the dialog without an explicit owner window.
        inputBox.SaferShowDialogWithOwner(Nothing)

        ' Cancel returns Nothing, which callers can tell apart from an entered name.
        If inputBox.Canceled Then Return Nothing

        Return inputBox.Input
    End Function


    ''' <summary>
    ''' Tries the base name, then "base (1)", "base (2)" and so on. Example: stored names {base,
    ''' base (1)} give Count 2 and maxAttempts 3; i runs 0 to 3, base and base (1) are taken, so
    ''' "base (2)" is returned.
    ''' </summary>
    Private Shared Function GetStartValue(tableStyleRepository As ITableStyleRepository) As String
        Dim styles = tableStyleRepository.GetStyles()
        Dim currentNames = styles.Select(Function(ts) ts.Name).ToHashSet()

        Dim baseName = Messages.PowerPoint.ShapeManipulation.ShapeStyles.NewTableStyle
        Dim maxAttempts = currentNames.Count + 1

        ' The range 0 To maxAttempts gives Count + 2 candidates, more than the number of existing
        ' names.
        For i = 0 To maxAttempts
            Dim name = If(i = 0, baseName, $"{baseName} ({i})")

            If Not currentNames.Contains(name) Then
                Return name
            End If
        Next

        ' On this path an empty string is returned as the input box's start value.
        Log.Error($"Table and Shape styles: error finding a style name, tried {maxAttempts} times.", Nothing)

        Return String.Empty
    End Function

    ''' <summary>
    ''' Names are validated against the admin styles location's name validator and must be unique
    ''' among current table style names, ignoring case, so "Blue" and "blue" conflict.
    ''' </summary>
    Private Shared Function GetRuleSet(ByVal tableStyleRepository As ITableStyleRepository) As ITextValidationRuleSet
        Dim stylesPath = FileSystem.PowerPointAdminStyles(True)
        Dim validator = stylesPath.GetNameValidator()

        Dim tableStyles = tableStyleRepository.GetStyles()
        Dim stylesNames = (From ts In tableStyles Select ts.Name).ToList

        Return TextValidationRuleSet.CreateItemNameValidationRuleSet(validator, stylesNames, Messages.PowerPoint.ShapeManipulation.Formatting.StyleNameAlreadyTaken, ItemIsUnique.Options.IgnoreCase)
    End Function
#End Region


End Class
End Namespace
