' Judges whether two shapes are alike enough in kind to be compared for alignment. Every
' non-autoshape and every autoshape type listed in the table fall into one broad rectangular-like
' family, and any two members of that family match. Otherwise, two shapes match only when both
' their shape type and their autoshape type are equal.
Imports Microsoft.Office
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters

Namespace PowerpointToolbox.SlideCheck.Checkers.ShapeAlignment

    ''' <summary>
    ''' Alignment logic: check similarity of shapes
    ''' </summary>
    Friend Class TypeChecking

        ''' <summary>
        ''' Autoshape types treated as close enough to a box to be grouped with plain rectangles,
        ''' text boxes and the other non-autoshapes.
        ''' </summary>
        Private Shared ReadOnly RectangularLikeAutoShapeTypes As Core.MsoAutoShapeType() =
            {Core.MsoAutoShapeType.msoShapeRectangle,
            Core.MsoAutoShapeType.msoShapeRoundedRectangle,
            Core.MsoAutoShapeType.msoShapeParallelogram,
            Core.MsoAutoShapeType.msoShapeSnip1Rectangle,
            Core.MsoAutoShapeType.msoShapeSnip2SameRectangle,
            Core.MsoAutoShapeType.msoShapeSnip2DiagRectangle,
            Core.MsoAutoShapeType.msoShapeTrapezoid,
            Core.MsoAutoShapeType.msoShapeFrame,
            Core.MsoAutoShapeType.msoShapeFoldedCorner,
            Core.MsoAutoShapeType.msoShapeSnipRoundRectangle,
            Core.MsoAutoShapeType.msoShapeRound1Rectangle,
            Core.MsoAutoShapeType.msoShapeRound2DiagRectangle,
            Core.MsoAutoShapeType.msoShapeRound2SameRectangle,
            Core.MsoAutoShapeType.msoShapeBevel,
            Core.MsoAutoShapeType.msoShapeRectangularCallout,
            Core.MsoAutoShapeType.msoShapeRoundedRectangularCallout,
            Core.MsoAutoShapeType.msoShapeFlowchartProcess,
            Core.MsoAutoShapeType.msoShapeFlowchartAlternateProcess,
            Core.MsoAutoShapeType.msoShapeFlowchartData,
            Core.MsoAutoShapeType.msoShapeFlowchartPredefinedProcess,
            Core.MsoAutoShapeType.msoShapeFlowchartInternalStorage,
            Core.MsoAutoShapeType.msoShapeFlowchartDocument,
            Core.MsoAutoShapeType.msoShapeFlowchartCard,
            Core.MsoAutoShapeType.msoShapeFlowchartTerminator,
            Core.MsoAutoShapeType.msoShapeFlowchartManualInput,
            Core.MsoAutoShapeType.msoShapeFlowchartManualOperation,
            Core.MsoAutoShapeType.msoShapeActionButtonBackorPrevious,
            Core.MsoAutoShapeType.msoShapeActionButtonBeginning,
            Core.MsoAutoShapeType.msoShapeActionButtonCustom,
            Core.MsoAutoShapeType.msoShapeActionButtonDocument,
            Core.MsoAutoShapeType.msoShapeActionButtonEnd,
            Core.MsoAutoShapeType.msoShapeActionButtonForwardorNext,
            Core.MsoAutoShapeType.msoShapeActionButtonHelp,
            Core.MsoAutoShapeType.msoShapeActionButtonHome,
            Core.MsoAutoShapeType.msoShapeActionButtonInformation,
            Core.MsoAutoShapeType.msoShapeActionButtonMovie,
            Core.MsoAutoShapeType.msoShapeActionButtonReturn,
            Core.MsoAutoShapeType.msoShapeActionButtonSound,
            Core.MsoAutoShapeType.msoShapeHorizontalScroll,
            Core.MsoAutoShapeType.msoShapeVerticalScroll}

        Public Shared Function TypeIsSimilar(shape1 As IShapeFromSlide, shape2 As IShapeFromSlide) As Boolean
            ' A rectangle autoshape and a text box both count as rectangular-like and match here,
            ' even though their shape types differ.
            If IsRectangularLike(shape1) AndAlso IsRectangularLike(shape2) Then Return True
            ' This comparison checks that shapes of the same type should be considered as aligned, even if they are not the same (ex. freeform, groups, connectors...)
            Return shape1.Type = shape2.Type AndAlso shape1.AutoshapeType = shape2.AutoshapeType
        End Function

        Private Shared Function IsRectangularLike(shape As IShapeFromSlide) As Boolean
            ' A shape whose type is not autoshape, such as a picture, group or placeholder, is
            ' rectangular-like whatever its AutoshapeType. An autoshape counts only if its type is
            ' in the table.
            Return shape.Type <> Core.MsoShapeType.msoAutoShape OrElse RectangularLikeAutoShapeTypes.Contains(shape.AutoshapeType)
        End Function

    End Class
End Namespace
