' Turns the first selected shape into a named shape style. The user is asked for a name in an
' input box, then the shape is checked, then a temporary duplicate with frozen colors is
' serialized. The input box starts with the first free variant of the default name and checks the
' entry against the repository's existing names, ignoring case. Cancelling gives an empty name and
' TryCreateFrom returns Nothing. Failures while duplicating or serializing also return Nothing,
' while a missing or table shape throws an ErrorMessageException.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Config
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.PathAndNameValidation
Imports LorviLin.Engine.PowerPoint.ColorReplacement.ColorReplacers
Imports LorviLin.Engine.PowerPoint.SlideConverter.MigrationOperations.ColorFreezer
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.CustomShapes
Imports LorviLin.Engine.PowerPoint.SelectionWrapping
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.Formatting
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.ThumbnailCreation
Imports LorviLin.Engine.Tools.UI.Validation
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Input
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language

Namespace PowerPoint.ShapeManipulation.CustomShapes
    Class CustomShapeCreator
        Public Shared Function TryCreateFrom(selectionRanges As ISelectionRangesWrapper,
                                             shapeStyleRepository As IShapeStyleRepository) _
            As IShapeStyle

            ' ShapeRange is 1-based, so this takes the first selected shape. The name prompt runs
            ' before the compatibility check, so a cancel returns Nothing without the shape ever
            ' being checked.
            Dim selectedShape = selectionRanges.ShapeRange(1)
            Dim name = GetStyleNameFromUser(shapeStyleRepository)

            If String.IsNullOrEmpty(name) Then
                Return Nothing
            End If

            AssertShapeIsCompatible(selectedShape)
            Return FromDuplicatedShapeWithFrozenColors(name, selectedShape)
        End Function

        Private Shared Function FromDuplicatedShapeWithFrozenColors(name As String, selectedShape As Shape) As IShapeStyle
            Dim temporaryShape As Shape = Nothing
            Try
                ' Work on a duplicate so that freezing colors never alters the user's shape. Top
                ' and Left are copied back so the serializer records the original position rather
                ' than wherever the duplicate was placed.
                temporaryShape = selectedShape.Duplicate()(1)
                temporaryShape.Top = selectedShape.Top
                temporaryShape.Left = selectedShape.Left
                Dim colorReplacer = AmbiguousShapeColorReplacer.CreateRegularFreezeColor()
                colorReplacer.TryReplace(temporaryShape, New FreezeColor)

                Return CustomShapeSerializer.CreateFromShape(temporaryShape, name)
            Catch
                ' Any failure in duplicating, recoloring or serializing yields Nothing instead of
                ' an exception.
                Return Nothing
            Finally
                ' Runs on success and failure alike, and the null check covers a Duplicate call
                ' that threw before assigning.
                temporaryShape?.TryDelete()
            End Try
        End Function

        Private Shared Sub AssertShapeIsCompatible(shape As Shape)
            If shape Is Nothing OrElse shape.IsTable Then
                Throw New ErrorMessageException(Messages.PowerPoint.ShapeManipulation.ShapeStyles.CannotExtractShapeStyle)
            End If
        End Sub

        Private Shared Function GetStyleNameFromUser(shapeStyleRepository As IShapeStyleRepository) As String
            Dim title As String = Messages.Instance.CustomShapes.AddCustomShapeTitle
            Dim prompt = Messages.Instance.CustomShapes.EnterNewName

            Dim newInputWindow As InputBox = InputBox.CreateFrom(
                title,
                prompt,
                GetRuleSet(shapeStyleRepository),
                GetStartValue(shapeStyleRepository))

            newInputWindow.SaferShowDialogWithOwner()

            ' A cancelled dialog returns an empty string, which TryCreateFrom treats as an abort.
            If Not newInputWindow.Canceled Then
                Return newInputWindow.Input
            End If

            Return ""
        End Function

        Private Shared Function GetStartValue(shapeStyleRepository As IShapeStyleRepository) As String
            Dim ts = shapeStyleRepository.GetStyles()
            Dim existing As HashSet(Of String) = ts.Select(Function(s) s.Name).ToHashSet()

            Dim defaultName = Messages.Instance.CustomShapes.NewCustomShape
            Dim maxCount = existing.Count + 1

            ' Tries existing.Count + 2 distinct names: the bare default first, then numbered
            ' variants. For example, if the default and its (1) variant are both taken, count 2
            ' returns the (2) variant.
            For count = 0 To maxCount
                Dim candidate = If(count = 0, defaultName, $"{defaultName} ({count})")
                If Not existing.Contains(candidate) Then
                    Return candidate
                End If
            Next

            Log.Error($"Custom Shapes: error finding a style name, tried {maxCount} times.")
            Return String.Empty
        End Function

        Public Shared Function GetRuleSet(shapeStyleRepository As IShapeStyleRepository) _
            As ITextValidationRuleSet
            Dim adminStyles = FileSystem.PowerPointAdminStyles(True)
            Dim validator As INameValidator = adminStyles.GetNameValidator
            ' Uniqueness is checked with case ignored, so a name that differs from an existing
            ' style only in case is rejected.
            Dim names = shapeStyleRepository.GetStyles().Select(Function(ts) ts.Name).ToList()

            Return TextValidationRuleSet.CreateItemNameValidationRuleSet(validator, names,
                                                                         Messages.PowerPoint.ShapeManipulation.Formatting.
                                                                             StyleNameAlreadyTaken,
                                                                         ItemIsUnique.Options.IgnoreCase)
        End Function
    End Class
End Namespace
