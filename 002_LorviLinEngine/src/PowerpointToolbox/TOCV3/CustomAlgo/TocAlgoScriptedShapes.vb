Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace PowerpointToolbox.TOCV3.CustomAlgo

    ''' <summary>
    ''' Dividers hold up to three shapes whose text comes from a script such as
    ''' "&lt;%SectionNum%&gt; &lt;%SectionName%&gt;" (see ScriptedShapeShapeDAL).
    ''' </summary>
    Public Class TocAlgoScriptedShapes
        Inherits TOCalgorithm

        Public Const AlgoUID As String = "ScriptedShapesTocAlgo"

        Public Overrides ReadOnly Property UID As String
            Get
                Return AlgoUID
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                Return "Scripted Shapes"
            End Get
        End Property

        Public Overrides ReadOnly Property Description As String
            Get
                Return "Differences with the base algorithm : " & Environment.NewLine &
                    "- Section and subsection dividers hold up to three shapes whose text is written from a script"
            End Get
        End Property

        Public Sub New(reminderShapesDAL As ReminderShapesDAL, slideDAL As SlideDAL, shapeDAL As ShapeDAL)
            MyBase.New(reminderShapesDAL, slideDAL, shapeDAL)
        End Sub

        Public Overrides ReadOnly Property DefautOptions() As TocContentOptions
            Get
                Return New TocContentOptions() With {
                    .CustomAlgoOptions = New ScriptedSpecificAlgoOptions()
                }
            End Get
        End Property

        <Serializable()>
        <Common.Attributes.SerializedInAttribute("TocContentOptions")>
        Public Class ScriptedSpecificAlgoOptions
            Inherits SpecificAlgoOptions

            Public Sh1SecDividerOptions As New ShapeScriptingParameters(True, ReminderShape.ScriptingTags.SectionNum)
            Public Sh2SecDividerOptions As New ShapeScriptingParameters(True, ReminderShape.ScriptingTags.SectionName)
            Public Sh3SecDividerOptions As New ShapeScriptingParameters(False, "")
            Public Sh1SubSecDividerOptions As New ShapeScriptingParameters(True, ReminderShape.ScriptingTags.SubSectionNum)
            Public Sh2SubSecDividerOptions As New ShapeScriptingParameters(True, ReminderShape.ScriptingTags.SubSectionName)
            Public Sh3SubSecDividerOptions As New ShapeScriptingParameters(True, ReminderShape.ScriptingTags.SectionName)

            ''' <summary>
            ''' One divider shape: whether it is drawn, and the script of its text.
            ''' </summary>
            <Serializable()>
            Public Class ShapeScriptingParameters
                <Description("If set to true, the shape is drawn on the dividers")>
                Public UseShapeInDividers As Boolean

                <Description("Text of the shape, with text variables such as <%SectionName%>")>
                Public script As String

                <XmlIgnore()> <NonSerialized()> Public ScriptTool As ScriptingToolReminder

                Public Sub New()
                    Me.New(False, "")
                End Sub

                Public Sub New(useShapeInDividers As Boolean, script As String)
                    Me.UseShapeInDividers = useShapeInDividers
                    Me.script = script
                End Sub
            End Class
        End Class
    End Class
End Namespace
