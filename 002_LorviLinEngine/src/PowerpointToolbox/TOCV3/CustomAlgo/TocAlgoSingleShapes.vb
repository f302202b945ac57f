' Defines a TOC algorithm variant that adds only its identity, display name and description to
' TOCalgorithm, handing the three DALs given at construction straight to the base class.
Namespace PowerpointToolbox.TOCV3.CustomAlgo
    Public Class TocAlgoSingleShapes : Inherits TOCalgorithm

        ''' <summary>
        ''' Kept as a constant so other code can refer to the identifier without an instance, and
        ''' UID returns the same value.
        ''' </summary>
        Public Const AlgoUID As String = "SingleShapesTocAlgo"

        Public Overrides ReadOnly Property UID As String
            Get
                Return AlgoUID
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                Return "Single Shapes"
            End Get
        End Property

        Public Overrides ReadOnly Property [Description] As String
            Get
                Return "Differences with the base algorithm : " & Environment.NewLine _
                        & "- No difference on the table of contents" & Environment.NewLine _
                        & "- A single shape on the subsection and section devider containing the section name and subsection Name"
            End Get
        End Property

        ''' <summary>
        ''' No DAL is created or checked here, so the caller decides which ShapeDAL this algorithm
        ''' uses.
        ''' </summary>
        Public Sub New(ByVal reminderShapesDAL As ReminderShapesDAL, ByVal slideDAL As SlideDAL, ByVal shapeDAL As ShapeDAL)
            MyBase.New(reminderShapesDAL, slideDAL, shapeDAL)
        End Sub

    End Class

End Namespace
