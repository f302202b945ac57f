Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Fixers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations

Namespace PowerpointToolbox.SlideCheck.Warnings
    ''' <summary>
    ''' Shapes nearly aligned on one edge whose sizes on that axis differ a little: the fixers move
    ''' them to a reference shape's position and give them its size.
    ''' </summary>
    Friend Class ShapeAlignmentResizeWarning
        Inherits ShapeAlignmentWarning

        Public Sub New(warningShapes As List(Of IShapeFromSlide), placeholdersInSlideValidForAlignment As List(Of IShapeFromSlide), location As ILocation, alignmentType As AlignmentType)
            MyBase.New(warningShapes, placeholdersInSlideValidForAlignment, location, alignmentType)
        End Sub

        ''' <summary>
        ''' As the alignment warning: the placeholder-like shape when there is a single one, none
        ''' when several disagree, else one fixer a distinct reference position.
        ''' </summary>
        Protected Overrides Function GetFixers() As List(Of IFixer)
            Dim shapesWithPriority As List(Of IShapeFromSlide) = GetShapesWithPriority()
            If shapesWithPriority.Count > 1 AndAlso Not AreNearerThanMinimalDistance(shapesWithPriority, AlignmentType) Then
                Return New List(Of IFixer)
            ElseIf shapesWithPriority.Count >= 1 Then
                Return New List(Of IFixer) From {
                    New ShapeAlignmentResizeFixer(Location, WarningShapes, shapesWithPriority.First(), AlignmentType)
                }
            End If

            Dim fixers As New List(Of ShapeAlignmentResizeFixer)
            For Each referenceShape In WarningShapes
                If Not fixers.Any(Function(fixer) AreNearerThanMinimalDistance(fixer.ReferenceShape, referenceShape, AlignmentType)) Then
                    fixers.Add(New ShapeAlignmentResizeFixer(Location, WarningShapes, referenceShape, AlignmentType))
                End If
            Next
            Return fixers.OrderBy(Function(fixer) fixer.ReferencePosition).Cast(Of IFixer).ToList()
        End Function
    End Class
End Namespace
