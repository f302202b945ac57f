' Builds a shape style from the first selected shape. It first asks the user for a name in an
' input box, which suggests a free default name and is validated against forbidden and existing
' style names. It then checks that the shape can be used and serializes a temporary duplicate
' whose colors have been frozen. A cancelled or empty name returns Nothing, and so does any
' failure while duplicating or serializing. An incompatible shape throws an ErrorMessageException
' instead. The name prompt comes before the compatibility check, so that error appears only after
' the user has entered a name.
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.FileIO
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint
Imports LorviLin.Engine.PowerPoint.ColorReplacement.ColorReplacers
Imports LorviLin.Engine.PowerPoint.SelectionWrapping
Imports LorviLin.Engine.PowerPoint.SlideConverter.MigrationOperations.ColorFreezer
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.Formatting
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.UI.Validation
Imports LorviLin.Engine.Tools.LorviLinTheme
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Input

Namespace PowerPoint.ShapeManipulation.ShapeStyles
Friend Class ShapeStyleCreator

    Public Shared Function TryCreateFrom(selectionRanges As ISelectionRangesWrapper, shapeStyleRepository As IShapeStyleRepository) As IShapeStyle
        ' Only the first shape of the selection is used; COM shape ranges are indexed from 1.
        Dim selectedShape = selectionRanges.ShapeRange(1)
        Dim styleName = GetStyleNameFromUser(shapeStyleRepository)

        If String.IsNullOrEmpty(styleName) Then
            Return Nothing
        End If

        ' Throws rather than returning Nothing, so the caller sees the CannotExtractShapeStyle
        ' message.
        AssertShapeIsCompatible(selectedShape)
        Return FromDuplicatedShapeWithFrozenColors(styleName, selectedShape)
    End Function

    Private Shared Function FromDuplicatedShapeWithFrozenColors(name As String, selectedShape As Microsoft.Office.Interop.PowerPoint.Shape) As IShapeStyle
        Dim duplicatedShape As Microsoft.Office.Interop.PowerPoint.Shape = Nothing

        Try
            ' Duplicate returns a ShapeRange, and (1) takes its only shape. PowerPoint offsets a
            ' duplicate, so the next two lines move it back onto the original's position.
            duplicatedShape = selectedShape.Duplicate()(1)
            duplicatedShape.Top = selectedShape.Top
            duplicatedShape.Left = selectedShape.Left


            ' Colors are frozen on the duplicate only, which leaves the user's selected shape
            ' unchanged.
            Dim freezer = AmbiguousShapeColorReplacer.CreateRegularFreezeColor()
            freezer.TryReplace(duplicatedShape, New FreezeColor())
            Return ShapeStyleSerializer.CreateFromShape(duplicatedShape, name)
        Catch
            Return Nothing
        Finally
            ' Runs on every path, including after the Return inside Try, so the temporary
            ' duplicate never stays on the slide.
            If duplicatedShape IsNot Nothing Then
                duplicatedShape.TryDelete()
            End If
        End Try
    End Function

    Private Shared Sub AssertShapeIsCompatible(shape As Microsoft.Office.Interop.PowerPoint.Shape)
        ' AndAlso short-circuits, so ShapeCanBePickedUp runs only for a non-null shape that is
        ' neither a table nor a group. It goes last because it calls PickUp, which copies the
        ' shape's formatting as a side effect.
        If ((shape IsNot Nothing) AndAlso (Not shape.IsTable()) AndAlso (Not shape.IsGroupShape()) AndAlso ShapeCanBePickedUp(shape)) Then
            Return
        End If
        Throw New Exceptions.ErrorMessageException(Messages.PowerPoint.ShapeManipulation.ShapeStyles.CannotExtractShapeStyle)
    End Sub

    Private Shared Function ShapeCanBePickedUp(shape As Microsoft.Office.Interop.PowerPoint.Shape) As Boolean
        Try
            shape.PickUp()
            Return True
        Catch
            Return False
        End Try
    End Function

    Private Shared Function GetStyleNameFromUser(shapeStyleRepository As IShapeStyleRepository) As String
        Dim messageTitle = Messages.PowerPoint.ShapeManipulation.ShapeStyles.AddShapeStyleTitle
        Dim message = Messages.PowerPoint.ShapeManipulation.ShapeStyles.AddShapeStyle
        Dim nameInputBox = InputBox.CreateFrom(messageTitle, message, GetRuleSet(shapeStyleRepository), GetStartValue(shapeStyleRepository), 0, Nothing)

        nameInputBox.SaferShowDialogWithOwner(Nothing)

        ' An empty string signals cancellation, and TryCreateFrom treats it as "abort, return
        ' Nothing".
        If nameInputBox.Canceled Then
            Return ""
        End If

        Return nameInputBox.Input
    End Function

    Private Shared Function GetStartValue(shapeStyleRepository As IShapeStyleRepository) As String
        Dim styles = shapeStyleRepository.GetStyles()
        Dim stylesNames = styles.Select(Function(ts) ts.Name).ToHashSet()
        Dim proposedDefault As String = Messages.PowerPoint.ShapeManipulation.ShapeStyles.NewShapeStyle

        ' With n distinct existing names, this tries n+2 candidates, so at least one is always
        ' free. For example, if "New" and "New (1)" exist, the loop returns "New (2)".
        For i = 0 To stylesNames.Count + 1
            Dim currentProposed = If(i = 0, proposedDefault, String.Format("{0} ({1})", proposedDefault, i))

            If Not stylesNames.Contains(currentProposed) Then
                Return currentProposed
            End If
        Next

        Log.[Error]($"Shape styles: error finding a style name, tried {stylesNames.Count + 1} times.", Nothing)
        Return String.Empty
    End Function

    ''' <summary>
    ''' Combines the admin forbidden-name validator with a case-insensitive uniqueness check against
    ''' existing style names. For example, "blue" is rejected when "Blue" exists.
    ''' </summary>
    Private Shared Function GetRuleSet(shapeStyleRepository As IShapeStyleRepository) As ITextValidationRuleSet
        Dim forbiddenNamesFile As String = Global.LorviLin.Common.Config.FileSystem.PowerPointAdminStyles(True)
        Dim nameValidator = forbiddenNamesFile.GetNameValidator()
        Dim styles = shapeStyleRepository.GetStyles()
        Dim stylesNames = styles.Select(Function(ts) ts.Name).ToList()

        Return TextValidationRuleSet.CreateItemNameValidationRuleSet(nameValidator, stylesNames,
                                                                     Messages.PowerPoint.ShapeManipulation.Formatting.StyleNameAlreadyTaken,
                                                                     ItemIsUnique.Options.IgnoreCase)

    End Function
End Class
End Namespace
