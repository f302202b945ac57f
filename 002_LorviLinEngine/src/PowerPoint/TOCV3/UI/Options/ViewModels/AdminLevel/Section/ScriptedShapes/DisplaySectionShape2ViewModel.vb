' Binds a Boolean option to UseShapeInDividers of the Sh2SecDividerOptions held in the
' scripted-shapes algorithm options. The value is reached by casting TocOptions.CustomAlgoOptions
' to ScriptedSpecificAlgoOptions. The label is built by inserting the Shape2 name into the shared
' DisplayShape format.
Imports StringsMessages = LorviLin.Common.Language.Messages
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Section.ScriptedShapes
    Public Class DisplaySectionShape2ViewModel : Inherits TocOptionViewModelBase(Of Boolean)
        Sub New(valueUpdateCommand As LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands.IValueUpdateCommand(Of Boolean), tocOptions As PowerpointToolbox.TOCV3.TocContentOptions)
            MyBase.New(valueUpdateCommand, tocOptions)
        End Sub

        ''' <summary>
        ''' Computed on each read rather than stored once. With a DisplayShape format such as
        ''' "Display {0}", the Shape2 text fills {0}.
        ''' </summary>
        Public Overrides ReadOnly Property Description As String
            Get
                Dim shapeName As String = StringsMessages.PowerPoint.Toc.EditAgenda.ScriptedShapes.Shape2
                Return String.Format(StringsMessages.PowerPoint.Toc.EditAgenda.ScriptedShapes.DisplayShape, shapeName)
            End Get
        End Property

        Protected Overrides Function InnerGetValue() As Boolean
            ' CType throws InvalidCastException when CustomAlgoOptions holds another algorithm's
            ' options type. If it is Nothing, the cast passes and the member access throws
            ' NullReferenceException.
            Return CType(TocOptions.CustomAlgoOptions, CustomAlgo.TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions).Sh2SecDividerOptions.UseShapeInDividers
        End Function

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            ' Writing needs the same cast as reading, so the setter fails under the same
            ' conditions as the getter.
            CType(TocOptions.CustomAlgoOptions, CustomAlgo.TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions).Sh2SecDividerOptions.UseShapeInDividers = newValue
        End Sub
    End Class
End Namespace
