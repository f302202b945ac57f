' Binds a Boolean option to UseShapeInDividers of the Sh1SubSecDividerOptions held in the
' scripted-shapes algorithm options. The value is reached by casting TocOptions.CustomAlgoOptions
' to ScriptedSpecificAlgoOptions. The label inserts the Shape1 name into the shared DisplayShape
' format, and the Sh1SecDividerOptions of section dividers are a separate setting.
Imports StringsMessages = LorviLin.Common.Language.Messages
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Subsection.ScriptedShapes
    Public Class DisplaySubSectionShape1ViewModel : Inherits TocOptionViewModelBase(Of Boolean)
        Sub New(valueUpdateCommand As LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands.IValueUpdateCommand(Of Boolean), tocOptions As PowerpointToolbox.TOCV3.TocContentOptions)
            MyBase.New(valueUpdateCommand, tocOptions)
        End Sub

        ''' <summary>
        ''' Rebuilt on every read. A DisplayShape format such as "Display {0}" gets the Shape1 text
        ''' in place of {0}.
        ''' </summary>
        Public Overrides ReadOnly Property Description As String
            Get
                Dim shapeName As String = StringsMessages.PowerPoint.Toc.EditAgenda.ScriptedShapes.Shape1
                Return String.Format(StringsMessages.PowerPoint.Toc.EditAgenda.ScriptedShapes.DisplayShape, shapeName)
            End Get
        End Property

        Protected Overrides Function InnerGetValue() As Boolean
            ' CType throws InvalidCastException when CustomAlgoOptions is not a
            ' ScriptedSpecificAlgoOptions. Nothing passes the cast but fails on the member access.
            Return CType(TocOptions.CustomAlgoOptions, CustomAlgo.TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions).Sh1SubSecDividerOptions.UseShapeInDividers
        End Function

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            ' Uses the same cast as the getter and fails under the same conditions.
            CType(TocOptions.CustomAlgoOptions, CustomAlgo.TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions).Sh1SubSecDividerOptions.UseShapeInDividers = newValue
        End Sub
    End Class
End Namespace
