' Splits a source slide's shapes into categories that are adjusted differently after pasting.
' ComputeTypesInStrictOrder fills all five lists in one pass and must run before
' GetSourceShapesOfType, which only returns the stored lists. Placeholders are further split by
' whether a destination placeholder matches them and, if not, by whether they hold content.
Imports System.ComponentModel
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.SlideConverter.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.SlideConverter.Tools
    Public Class ShapeSorter
        Implements IShapeSorter

        Private _SimpleShapes As List(Of MsPowerPoint.Shape)
        Private _Placeholders As List(Of MsPowerPoint.Shape)
        Private _FakePlaceholders As List(Of MsPowerPoint.Shape)
        Private _ExcessPlaceHoldersWithContent As List(Of MsPowerPoint.Shape)
        Private _ExcessPlaceHoldersWithoutContent As List(Of MsPowerPoint.Shape)

        Public Function GetSourceShapesOfType(type As ShapeType) As IList(Of MsPowerPoint.Shape) Implements IShapeSorter.GetSourceShapesOfType
            Select Case type
                Case ShapeType.FakePlaceholder
                    Return _FakePlaceholders
                Case ShapeType.ExcessPlaceHolderWithContent
                    Return _ExcessPlaceHoldersWithContent
                Case ShapeType.MatchedPlaceHolders
                    Return _Placeholders
                Case ShapeType.SimpleShape
                    Return _SimpleShapes
                Case ShapeType.ExcessPlaceHolderEmpty
                    Return _ExcessPlaceHoldersWithoutContent
                Case Else
                    ' Any ShapeType value with no list here is rejected instead of returning
                    ' Nothing.
                    Throw New InvalidEnumArgumentException("type")
            End Select
        End Function


        Public Sub ComputeTypesInStrictOrder(sourceSlide As MsPowerPoint.Slide, destSlide As MsPowerPoint.Slide)
            Dim sourceNoneGroupedShapes = sourceSlide.ShapeList()
            _Placeholders = sourceSlide.PlaceholderList()
            ' Simple shapes are the listed shapes whose type is not placeholder; fake placeholders
            ' are the remaining listed shapes that PlaceholderList did not return.
            _SimpleShapes = sourceNoneGroupedShapes.Where(Function(shape As MsPowerPoint.Shape) shape.Type <> Microsoft.Office.Core.MsoShapeType.msoPlaceholder).ToList()
            _FakePlaceholders = sourceNoneGroupedShapes.Except(_Placeholders).Except(_SimpleShapes).ToList()

            ' The excess lists must be computed from the full placeholder list before it is
            ' narrowed below to the matched placeholders only.
            ComputeExcessPlaceHolders(_Placeholders, destSlide.PlaceholderList())
            _Placeholders = _Placeholders.Except(_ExcessPlaceHoldersWithContent).Except(_ExcessPlaceHoldersWithoutContent).ToList()
        End Sub

        Private Sub ComputeExcessPlaceHolders(sourcePlaceholders As List(Of MsPowerPoint.Shape), destPlaceHolders As List(Of MsPowerPoint.Shape))
            Dim destinationMapper = New ShapesMapper(destPlaceHolders)
            'Get only excess sources(Not mapped to any destination)
            Dim excessPlaceHolders = sourcePlaceholders.Where(Function(shape) destinationMapper.GetCorrespondingShape(shape) Is Nothing).ToArray()

            ' A placeholder counts as having content when it holds text, is a table or has a
            ' chart; the remaining excess placeholders go to the empty list.
            _ExcessPlaceHoldersWithContent = excessPlaceHolders.Where(Function(shape)
                                                                          Return (shape.HasTextFrame AndAlso shape.TextFrame.HasText) OrElse
                                                                          (shape.IsTable()) OrElse
                                                                          (shape.HasChart)
                                                                      End Function).ToList()

            _ExcessPlaceHoldersWithoutContent = excessPlaceHolders.Except(_ExcessPlaceHoldersWithContent).ToList()
        End Sub

    End Class

End Namespace
