' Applies or removes a chosen color on the current PowerPoint selection, as fill, outline or font
' color. Each applier implements the shared apply/remove contract and remembers the last color
' applied. A shared base checks the selection first and rejects charts and empty selections with
' user-facing error messages. Fill and outline build a color applier from the active theme's
' colors with variations, wrap it in a fill or outline action, and hand it to a replacer for the
' selection. Font color is written straight onto the selected text and selected table cells,
' adding a theme color index and brightness when the color matches one.
Imports System.Drawing
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.ColorsToolbar.ColorsAppliers

    Public Class BaseApplier

        ''' <summary>
        ''' The PowerPoint application whose current selection every check and applier reads;
        ''' derived constructors set it once.
        ''' </summary>
        Protected ReadOnly Application As Application

        Protected Sub New(application As Application)
            Me.Application = application
        End Sub

        ''' <summary>
        ''' The chart check runs before the count check, so a chart selection reports the chart
        ''' message even when no shapes are returned.
        ''' </summary>
        Protected Sub AssertShapeSelectionIsValid()
            Dim selection = Application.TryGetSelection()
            Dim shapes = selection.SaferShapes()
            AssertSelectionIsNotAChart(selection)

            If shapes.Count = 0 Then
                Throw New ErrorMessageException(Messages.Instance.ColorsPane.NoShapesSelected)
            End If
        End Sub

        Protected Sub AssertTextSelectionIsValid()
            Dim selection = Application.TryGetSelection()
            Dim selectedTextRange = selection.TryGetTextRange()
            AssertSelectionIsNotAChart(selection)

            ' A table selection passes even with no selected text, because font coloring handles
            ' the selected table cells separately.
            If (selectedTextRange Is Nothing OrElse selectedTextRange.Count = 0) AndAlso
               Not selection.IsInTable() Then
                Throw New ErrorMessageException(Messages.Instance.ColorsPane.NoTextSelected)
            End If
        End Sub

        Private Sub AssertSelectionIsNotAChart(selection As Selection)
            If selection.IsInChart() Then
                Throw New ErrorMessageException(Messages.Instance.ColorsPane.ChartsNotSupported)
            End If
        End Sub

    End Class

    Public Class FillApplier
        Inherits BaseApplier
        Implements IColorApplier

        ''' <summary>
        ''' Starts as the constructor's first color and changes only after an Apply gets through
        ''' validation and replacement.
        ''' </summary>
        Public Property LastColor As Color Implements IColorApplier.LastColor
        Private ReadOnly Property ColorReplacer As Replacers.IColorToolbarReplacer
        Private ReadOnly Property ColorApplierFactory As ColorReplacement.ColorApplier.IColorApplierFactory

        Public Sub New(application As Application,
                       firstColor As Color,
                       colorReplacer As Replacers.IColorToolbarReplacer,
                       colorApplierFactory As ColorReplacement.ColorApplier.IColorApplierFactory)
            MyBase.New(application)
            LastColor = firstColor
            Me.ColorReplacer = colorReplacer
            Me.ColorApplierFactory = colorApplierFactory
        End Sub

        Public Sub Apply(color As Color) Implements IColorApplier.Apply
            AssertShapeSelectionIsValid()

            ' Theme colors come from the active presentation's slide master, so the factory can
            ' match the chosen color against the theme colors and their variations.
            Dim themeColors = LorviLin.Engine.PowerPoint.Helpers.ThemeColorVariationHelper.GetThemeColorsWithVariations(Engine.PowerPoint.Application.ActivePresentation.SlideMaster.Theme.ThemeColorScheme)
            Dim colorApplier As ColorReplacement.ColorApplier.IColorApplier = ColorApplierFactory.Create(themeColors, color)

            Dim selection = Application.TryGetSelection()
            ColorReplacer.Replace(selection, New Actions.FillAction(colorApplier))

            LastColor = color
        End Sub

        ''' <summary>
        ''' Removal hides the fill of each selected shape instead of setting a color, and LastColor
        ''' is left unchanged.
        ''' </summary>
        Public Sub Remove() Implements IColorApplier.Remove
            AssertShapeSelectionIsValid()
            Dim selection = Application.TryGetSelection()
            Dim shapes = selection?.SaferShapes()
            For Each shape In shapes
                shape.Fill.Visible = MsoTriState.msoFalse
            Next
        End Sub

    End Class

    Public Class FontApplier
        Inherits BaseApplier
        Implements IColorApplier

        Public Property LastColor As Color Implements IColorApplier.LastColor

        Public Sub New(application As Application,
                       firstColor As Color)
            MyBase.New(application)
            LastColor = firstColor
        End Sub

        Public Sub Apply(color As Color) Implements IColorApplier.Apply

            ' Tracks whether table cells were colored, so a selection with no text range can stop
            ' early instead of reaching the text path below.
            Dim selectedIsTable = False
            ' Looked up once and shared by the table path and the text path; when it is Nothing,
            ' only the RGB value is written.
            Dim themeColor = Helpers.ThemeColorVariationHelper.GetThemeColorFromColor(color)

            If Application.TryGetSelection().IsInTable Then
                ApplyToTable(color, themeColor)
                selectedIsTable = True
            End If

            ' Validation throws here when there is neither selected text nor a table, so after the
            ' table case a Nothing result just means there is nothing more to color.
            Dim selectedTextRange As TextRange = GetSelectedTextRange()
            If selectedTextRange Is Nothing AndAlso selectedIsTable Then Exit Sub

            ' RGB is set first, and when a theme match exists the theme index and brightness are
            ' then set on top of it, keeping the text linked to the theme.
            selectedTextRange.Font.Color.RGB = ColorTranslator.ToOle(color)
            If themeColor IsNot Nothing Then
                selectedTextRange.Font.Color.ObjectThemeColor = CType(themeColor.ColorSchemeIndex, MsoThemeColorIndex)
                selectedTextRange.Font.Color.Brightness = themeColor.Brightness
            End If

            LastColor = color
        End Sub

        Private Sub ApplyToTable(color As Color, themeColor As Helpers.ThemeColorWithBrightness)
            ' Walks each table shape in the selection, flattens its cells, keeps only the selected
            ' cells, and applies the color with its theme information to each cell's text.
            Application.TryGetSelection().SaferShapes().
                Where(AddressOf PptShapeExtensions.IsTable).
                SelectMany(AddressOf GetTableCells).
                Where(AddressOf IsSelected).
                Select(AddressOf GetTextRange).
                ForEach(Sub(textRange) textRange.SaferApplyThemeColor(color, themeColor))
        End Sub

        Private Shared Function GetTableCells(t As Shape) As IEnumerable(Of Cell)
            Return t.Table.GetCells
        End Function

        Private Shared Function IsSelected(cell As Cell) As Boolean
            Return cell.Selected
        End Function

        Private Shared Function GetTextRange(cell As Cell) As TextRange
            Return cell.Shape.TextFrame.TextRange
        End Function

        ''' <summary>
        ''' Resets each enumerated part of the selected text to the theme's Text1 color rather than
        ''' removing the color; LastColor is not changed.
        ''' </summary>
        Public Sub Remove() Implements IColorApplier.Remove
            Dim selectedTextRange As TextRange = GetSelectedTextRange()

            For Each TextRange As TextRange In selectedTextRange
                TextRange.Font.Color.ObjectThemeColor = MsoThemeColorIndex.msoThemeColorText1
            Next
        End Sub

        Private Function GetSelectedTextRange() As TextRange
            AssertTextSelectionIsValid()
            Return Application.TryGetSelection().TryGetTextRange()
        End Function

    End Class

    ''' <summary>
    ''' Defines the logic to apply when changing outline color
    ''' </summary>
    Public Class OutlineApplier
        Inherits BaseApplier
        Implements IColorApplier

        Private ReadOnly Property ColorReplacer As Replacers.IColorToolbarReplacer
        Private ReadOnly Property ColorApplierFactory As ColorReplacement.ColorApplier.IColorApplierFactory
        ''' <summary>
        ''' Line weight used by Apply; Remove passes 0 instead.
        ''' </summary>
        Private ReadOnly Property DefaultWeight As Integer = 1
        Public Property LastColor As Color Implements IColorApplier.LastColor

        Public Sub New(application As Application,
                       firstColor As Color,
                       colorReplacer As Replacers.IColorToolbarReplacer,
                       colorApplierFactory As ColorReplacement.ColorApplier.IColorApplierFactory)
            MyBase.New(application)
            LastColor = firstColor
            Me.ColorReplacer = colorReplacer
            Me.ColorApplierFactory = colorApplierFactory
        End Sub

        Public Sub Apply(color As Color) Implements IColorApplier.Apply
            Outline(color, DefaultWeight)
            LastColor = color
        End Sub

        ''' <summary>
        ''' Removal reuses Outline with a transparent color and zero weight, which makes the line
        ''' fully transparent.
        ''' </summary>
        Private Sub RemoveOutline() Implements IColorApplier.Remove
            Outline(Color.Transparent, 0)
        End Sub

        ''' <summary>
        ''' Validation in GetSelectedShapes runs before the Try, so selection errors reach the
        ''' caller. Weight 1 gives transparency 0, a visible line, and weight 0 gives transparency
        ''' 1, a hidden line.
        ''' </summary>
        Private Sub Outline(color As Color, weight As Single)
            Dim shapes = GetSelectedShapes()
            Dim themeColors = Helpers.ThemeColorVariationHelper.GetThemeColorsWithVariations(Engine.PowerPoint.Application.ActivePresentation.SlideMaster.Theme.ThemeColorScheme)
            Dim colorApplier = ColorApplierFactory.Create(themeColors, color)
            Dim selection = Application.TryGetSelection()

            Try
                For Each shape In shapes
                    shape.Line.Weight = weight
                    shape.Line.Transparency = If(weight > 0, 0, 1)
                Next

                ColorReplacer.Replace(selection, New Actions.OutlineAction(colorApplier))
                ' Because Outline sets LastColor itself, Remove records Color.Transparent when the
                ' replacement succeeds.
                LastColor = color
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Hides the base check for calls made inside this class. After the base checks pass, a
        ''' selection inside a table is rejected, because tables cannot be outlined.
        ''' </summary>
        Private Overloads Sub AssertShapeSelectionIsValid()
            MyBase.AssertShapeSelectionIsValid()
            If Application.TryGetSelection().IsInTable Then
                Throw New ErrorMessageException(Messages.Instance.ColorsPane.CannotOutlineTable)
            End If
        End Sub

        Private Function GetSelectedShapes() As IList(Of Shape)
            AssertShapeSelectionIsValid()
            Return Application.TryGetSelection().SaferShapes()
        End Function

    End Class

End Namespace
