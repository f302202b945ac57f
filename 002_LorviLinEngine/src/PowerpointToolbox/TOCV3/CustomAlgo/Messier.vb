' Adapts the base table-of-contents algorithm for one layout style. A ShapeDAL subclass changes
' how dividers for unnumbered sections are drawn. A TOCalgorithm subclass gives the algorithm its
' identity and default options, which carry an appendix name. The divider override only moves the
' title shape and then hands all further drawing to the base method.
Imports System.ComponentModel
Imports Microsoft.Office.Interop

Namespace PowerpointToolbox.TOCV3.CustomAlgo
    Public Class MessierShapeDAL
        Inherits ShapeDAL

        Public Sub New(ByVal presentationAsTocItem As IPresentationAsTocItem)
            MyBase.New(presentationAsTocItem)
        End Sub

        ''' <summary>
        ''' For an unnumbered section, the title is stretched leftward to the level-one number
        ''' column while its right edge stays fixed. For example, with Left 100, Width 300 and
        ''' LeftNumLevel1 40, Width becomes 360 and Left becomes 40, so the right edge stays at 400.
        ''' Width is set before Left because it reads the old Left. The cast assumes currentItem is
        ''' a Section.
        ''' </summary>
        Protected Overrides Sub CustomizeCurrentItemSectionDivider(currentItem As TocItem, numberShape As MsPowerPoint.Shape, titleShape As MsPowerPoint.Shape, slideIndexShape As MsPowerPoint.Shape, options As TocContentOptions, onlyPerformSizeOperations As Boolean)
            If Not CType(currentItem, Section).IsNumbered Then
                titleShape.Width = titleShape.Width + (titleShape.Left - CurrentPositions.LeftNumLevel1)
                titleShape.Left = CurrentPositions.LeftNumLevel1
                ' A small left inset keeps the text off the new left edge.
                titleShape.TextFrame.MarginLeft = 5.67
            End If

            ' The base customization runs after the move, so it works on the adjusted title
            ' geometry.
            MyBase.CustomizeCurrentItemSectionDivider(currentItem, numberShape, titleShape, slideIndexShape, options, onlyPerformSizeOperations)
        End Sub

    End Class

    Public Class TocAlgoMessier
        Inherits TOCalgorithm

        Public Const AlgoUID As String = "MessierTocAlgo"

        Public Overrides ReadOnly Property UID As String
            Get
                Return AlgoUID
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                Return "Fernhill"
            End Get
        End Property

        Public Overrides ReadOnly Property Description As String
            Get
                Return "Differences with the base algorithm : " & Environment.NewLine &
                    "- dividers with unumbered sections (title shape is moved on the left)" & Environment.NewLine &
                    "- subsection dividers in Appendix (identical to an unumbered section dividers with Appendix inserted  before subsection name"
            End Get
        End Property

        Public Sub New(reminderShapesDAL As ReminderShapesDAL, slideDAL As SlideDAL, shapeDAL As ShapeDAL)
            MyBase.New(reminderShapesDAL, slideDAL, shapeDAL)
        End Sub

        ''' <summary>
        ''' Each read builds new options, so changing the returned object does not alter later
        ''' defaults.
        ''' </summary>
        Public Overrides ReadOnly Property DefautOptions() As TocContentOptions
            Get
                Return New TocContentOptions() With {
                                .CustomAlgoOptions = New MessierpecificAlgoOptions()
                            }
            End Get
        End Property

        <Serializable()>
        <Common.Attributes.SerializedInAttribute("TocContentOptions")>
        Public Class MessierpecificAlgoOptions
            Inherits SpecificAlgoOptions

            <Description("Appendix name as it appears in the subsection dividers")>
            Public Property AppendixName As String

            ''' <summary>
            ''' AppendixName defaults to "Appendix" until the options are changed.
            ''' </summary>
            Public Sub New()
                AppendixName = "Appendix"
            End Sub

        End Class

    End Class


End Namespace
