Imports LorviLin.Engine.PowerpointToolbox.TOCV3.Breadcrumb

Namespace PowerpointToolbox.TOCV3
    ''' <summary>
    ''' One of the two breadcrumb shapes of the breadcrumb storage layout, tagged with its type's
    ''' name: its text is the breadcrumb's script, and the options of the whole breadcrumb are kept
    ''' in its alternative text.
    ''' </summary>
    Public Class BreadcrumbShape
        Inherits TocTemplateShape

        Public Sub New(tocShapesSet As TocShapes, type As BreadcrumbShapeType)
            MyBase.New(type.ToString(), TemplateUseType.Breadcrumb, TemplateShapeType.TextContainer, tocShapesSet)
        End Sub

        Public ReadOnly Property Text As String
            Get
                Return GetLayoutShape().TextFrame.TextRange.Text
            End Get
        End Property

        Public ReadOnly Property Options As BreadcrumbOptions
            Get
                Return BreadcrumbOptions.LoadOptions(GetLayoutShape().AlternativeText)
            End Get
        End Property

        ''' <summary>
        ''' True when the layout holds both breadcrumb shapes.
        ''' </summary>
        Public Shared Shadows Function FoundInCustomLayout(layout As MsPowerPoint.CustomLayout) As Boolean
            Dim ids As New HashSet(Of String)
            For Each shape As MsPowerPoint.Shape In layout.Shapes
                Dim id = TagKeys.ShapesTags.GetTagOrNothing(shape, IDTagKey)
                If id IsNot Nothing Then ids.Add(id)
            Next
            Return [Enum].GetNames(GetType(BreadcrumbShapeType)).All(Function(name) ids.Contains(name))
        End Function
    End Class
End Namespace
