' Brings either a shape or a slide into view, through two BringToView overloads that are chosen by
' argument type.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ShapeManipulation.SmartPainter.Navigation
Public Interface IPowerPointNavigator
    Sub BringToView(shape As Shape)

    Sub BringToView(slide As Slide)
End Interface
End Namespace
