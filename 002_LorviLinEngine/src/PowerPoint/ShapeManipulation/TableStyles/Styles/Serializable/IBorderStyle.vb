Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes

Namespace PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
''' <summary>
''' Only color, transparency and weight are considered as parts of a border "style". For the other, only standard default values may be set (see <see cref="BorderInstruction"/>)
''' </summary>
<SerializedIn("TableStyleFileLoader", Method.Json, "In PowerPoint Table Styles files")>
Public Interface IBorderStyle
    ''' <summary>
    ''' Marked as serialized to JSON in table style files, yet the interface declares only ApplyTo
    ''' and no data members.
    ''' </summary>
    Sub ApplyTo(border As Microsoft.Office.Interop.PowerPoint.LineFormat)

End Interface
End Namespace
