' Registers a table-of-contents algorithm variant on top of TOCalgorithm by supplying a fixed
' identifier, a display name and a description text. Besides those three read-only properties it
' overrides nothing, and its constructor hands its three data-access objects straight to the base
' class, so any behaviour beyond these properties comes from TOCalgorithm.
Namespace PowerpointToolbox.TOCV3.CustomAlgo

    Public Class TocAlgoDaldano
        Inherits TOCalgorithm

        ''' <summary>
        ''' Public constant returned by UID, so callers can compare against this algorithm's
        ''' identifier without creating an instance.
        ''' </summary>
        Public Const AlgoUID As String = "LOr00000TocAlgo"

        Public Overrides ReadOnly Property UID As String
            Get
                Return AlgoUID
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                Return "Daldano"
            End Get
        End Property

        Public Overrides ReadOnly Property Description As String
            Get
                Return "Differences with the base algorithm : " & Environment.NewLine &
                    "- No section numbers on the table of contents" & Environment.NewLine &
                    "- A red line under each section on the table of contents" & Environment.NewLine &
                    "- A navigation box in each devider describing the list of sections" & Environment.NewLine &
                    "- Dividers containing a shape with the section title and another with the section list (current section is displayed in bold)"
            End Get
        End Property

        Public Sub New(reminderShapesDAL As ReminderShapesDAL, slideDAL As SlideDAL, shapeDAL As ShapeDAL)
            ' The three data-access objects are passed to the base constructor unchanged.
            MyBase.New(reminderShapesDAL, slideDAL, shapeDAL)
        End Sub
    End Class
End Namespace
