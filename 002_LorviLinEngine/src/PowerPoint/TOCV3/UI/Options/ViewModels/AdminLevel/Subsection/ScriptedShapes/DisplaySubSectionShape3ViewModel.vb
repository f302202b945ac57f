' Binds a Boolean option to UseShapeInDividers of the Sh3SubSecDividerOptions in the
' scripted-shapes algorithm options. The value is reached by casting TocOptions.CustomAlgoOptions
' to ScriptedSpecificAlgoOptions. The label fills the shared DisplayShape format with the Shape3
' name, and it differs from the Shape1 and Shape2 subsection view models only in that argument and
' the target field.
Imports StringsMessages = LorviLin.Common.Language.Messages
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Subsection.ScriptedShapes
    Public Class DisplaySubSectionShape3ViewModel : Inherits TocOptionViewModelBase(Of Boolean)
        Sub New(valueUpdateCommand As LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands.IValueUpdateCommand(Of Boolean), tocOptions As PowerpointToolbox.TOCV3.TocContentOptions)
            MyBase.New(valueUpdateCommand, tocOptions)
        End Sub

        ''' <summary>
        ''' Computed on each read from the message strings, not stored when the instance is created.
        ''' </summary>
        Public Overrides ReadOnly Property Description As String
            Get
                Dim shapeName As String = StringsMessages.PowerPoint.Toc.EditAgenda.ScriptedShapes.Shape3
                Return String.Format(StringsMessages.PowerPoint.Toc.EditAgenda.ScriptedShapes.DisplayShape, shapeName)
            End Get
        End Property

        Protected Overrides Function InnerGetValue() As Boolean
            ' The cast throws InvalidCastException unless CustomAlgoOptions is a
            ' ScriptedSpecificAlgoOptions. A Nothing value fails on the member access.
            Return CType(TocOptions.CustomAlgoOptions, CustomAlgo.TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions).Sh3SubSecDividerOptions.UseShapeInDividers
        End Function

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            ' Changes only the subsection-level Shape3 flag; the section-level
            ' Sh3SecDividerOptions stays as it was.
            CType(TocOptions.CustomAlgoOptions, CustomAlgo.TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions).Sh3SubSecDividerOptions.UseShapeInDividers = newValue
        End Sub
    End Class
End Namespace
