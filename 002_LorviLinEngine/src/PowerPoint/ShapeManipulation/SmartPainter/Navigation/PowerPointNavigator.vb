' Works out where a shape or slide lives and asks the matching Location to show it. A shape's
' parent decides the kind: a Slide, a CustomLayout or a Master each maps to its own Location, and
' any other parent throws an ErrorMessageException naming its type.
Imports LorviLin.Common.Exceptions
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ShapeManipulation.SmartPainter.Navigation
    Public Class PowerPointNavigator
        Implements IPowerPointNavigator

        Private ReadOnly _application As Application

        Public Sub New(application As Application)
            _application = application
        End Sub

        Public Sub BringToView(shape As Shape) Implements IPowerPointNavigator.BringToView
            Dim parent = shape.Parent
            Dim location = GetParentLocation(parent)
            location.Show()
        End Sub

        Public Sub BringToView(slide As Slide) Implements IPowerPointNavigator.BringToView
            Dim location = New SlideLocation(_application, slide)
            location.Show()
        End Sub

        ''' <summary>
        ''' Example: a shape on a slide layout has a CustomLayout parent, so it is shown in master
        ''' view with that layout selected.
        ''' </summary>
        Private Function GetParentLocation(parent As Object) As Location
            If TypeOf (parent) Is Slide Then
                Return New SlideLocation(_application, CType(parent, Slide))
            ElseIf TypeOf (parent) Is CustomLayout Then
                Return New CustomLayoutLocation(_application, CType(parent, CustomLayout))
            ElseIf TypeOf (parent) Is Master Then
                Return New MasterLocation(_application, CType(parent, Master))
            Else
                Throw New ErrorMessageException(String.Format("Parent Type:{0}  is unexpected", TypeName(parent)))
            End If
        End Function
    End Class
End Namespace
