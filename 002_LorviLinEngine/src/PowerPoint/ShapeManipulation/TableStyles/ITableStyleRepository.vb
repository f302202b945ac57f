' Stores table styles, removes them by name and returns them as a List; listeners subscribe to
' Updated.
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles

Namespace PowerPoint.ShapeManipulation.TableStyles
Public Interface ITableStyleRepository
    Sub Add(newStyle As TableStyle)

    Sub Delete(name As String)

    Function GetStyles() As List(Of TableStyle)

    Event Updated()
End Interface
End Namespace
