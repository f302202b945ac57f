' Produces a margin style that ignores the text frame given and returns a new DummyMarginStyle on
' each call.
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable

Namespace PowerPoint.ShapeManipulation.TableStyles.Creators

Friend Class DummyMarginStyleCreator
    Implements IMarginStyleCreator

    Public Function CreateFrom(textFrame As Microsoft.Office.Interop.PowerPoint.TextFrame) As IMarginStyle Implements IMarginStyleCreator.CreateFrom
        Return New DummyMarginStyle
    End Function
End Class

End Namespace
