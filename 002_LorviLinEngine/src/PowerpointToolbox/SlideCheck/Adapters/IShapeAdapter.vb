' Gives slide checks a read-only view of a PowerPoint shape: its identity, text, geometry, Office
' shape-type enums and visibility flags. GetSubShapes returns the same adapter type, so callers
' can walk nested shapes recursively. GetConnectedShapeIds refers to other shapes by the integer
' IDs that the ID property exposes.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerpointToolbox.SlideCheck.Adapters
Public Interface IShapeAdapter
    ReadOnly Property Name As String
    ReadOnly Property ID As Integer
    ReadOnly Property HasText As Boolean
    ReadOnly Property TextRange As ITextRangeAdapter
    ReadOnly Property Geometry As IShapeGeometryAdapter
    ReadOnly Property Type As MsoShapeType
    ReadOnly Property AutoshapeType As MsoAutoShapeType
    ReadOnly Property PlaceHolderType As PpPlaceholderType
    ReadOnly Property IsPlaceholder As Boolean
    ReadOnly Property IsFooterOrHeader As Boolean
    ReadOnly Property IsConnector As Boolean
    ReadOnly Property Visible As Boolean
    ReadOnly Property HasVisibleFill As Boolean
    ReadOnly Property HasVisibleBorder As Boolean
    ReadOnly Property IsTableShape As Boolean
    ''' <summary>
    ''' Fonts come back as the shared FontStyle type, not as Office interop objects.
    ''' </summary>
    Function GetFontsUsedInShape() As IEnumerable(Of LorviLin.Common.Style.FontStyle)
    Function GetSubShapes() As IEnumerable(Of IShapeAdapter)
    Function GetConnectedShapeIds() As IEnumerable(Of Integer)
End Interface
End Namespace
