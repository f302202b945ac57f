' Reads an interop LineFormat border into a concrete BorderStyle, the type that IRowStyle's
' converter names for border entries.
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable

Namespace PowerPoint.ShapeManipulation.TableStyles.Creators
Public Interface IBorderStyleCreator
    Function CreateFrom(border As Microsoft.Office.Interop.PowerPoint.LineFormat) As BorderStyle
End Interface
End Namespace
