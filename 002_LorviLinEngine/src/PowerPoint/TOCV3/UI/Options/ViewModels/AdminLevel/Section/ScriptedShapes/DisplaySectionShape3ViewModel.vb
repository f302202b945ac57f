' Binds a Boolean option to UseShapeInDividers of the Sh3SecDividerOptions in the scripted-shapes
' algorithm options. The value is reached by casting TocOptions.CustomAlgoOptions to
' ScriptedSpecificAlgoOptions. The label fills the shared DisplayShape format with the Shape3
' name, so it differs from the Shape2 view model only in that argument.
Imports StringsMessages = LorviLin.Common.Language.Messages
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Section.ScriptedShapes
    Public Class DisplaySectionShape3ViewModel : Inherits TocOptionViewModelBase(Of Boolean)
        Sub New(valueUpdateCommand As LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands.IValueUpdateCommand(Of Boolean), tocOptions As PowerpointToolbox.TOCV3.TocContentOptions)
            MyBase.New(valueUpdateCommand, tocOptions)
        End Sub

        ''' <summary>
        ''' Evaluated on every read, so the formatted text is rebuilt from the message strings each
        ''' time rather than fixed at construction.
        ''' </summary>
        Public Overrides ReadOnly Property Description As String
            Get
                Dim shapeName As String = StringsMessages.PowerPoint.Toc.EditAgenda.ScriptedShapes.Shape3
                Return String.Format(StringsMessages.PowerPoint.Toc.EditAgenda.ScriptedShapes.DisplayShape, shapeName)
            End Get
        End Property

        Protected Overrides Function InnerGetValue() As Boolean
            ' The cast requires CustomAlgoOptions to be a ScriptedSpecificAlgoOptions; any other
            ' type throws InvalidCastException. Nothing fails on the member access.
            Return CType(TocOptions.CustomAlgoOptions, CustomAlgo.TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions).Sh3SecDividerOptions.UseShapeInDividers
        End Function

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            CType(TocOptions.CustomAlgoOptions, CustomAlgo.TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions).Sh3SecDividerOptions.UseShapeInDividers = newValue
        End Sub
    End Class
End Namespace
