' Binds a Boolean option to UseShapeInDividers of the Sh2SubSecDividerOptions in the
' scripted-shapes algorithm options. The value is reached by casting TocOptions.CustomAlgoOptions
' to ScriptedSpecificAlgoOptions. The label fills the shared DisplayShape format with the Shape2
' name, the same text as the section-level Shape2 option.
Imports StringsMessages = LorviLin.Common.Language.Messages
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Subsection.ScriptedShapes
    Public Class DisplaySubSectionShape2ViewModel : Inherits TocOptionViewModelBase(Of Boolean)
        Sub New(valueUpdateCommand As LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands.IValueUpdateCommand(Of Boolean), tocOptions As PowerpointToolbox.TOCV3.TocContentOptions)
            MyBase.New(valueUpdateCommand, tocOptions)
        End Sub

        ''' <summary>
        ''' Both this and the section-level Shape2 view model produce identical text, so the label
        ''' alone does not show which divider level is edited.
        ''' </summary>
        Public Overrides ReadOnly Property Description As String
            Get
                Dim shapeName As String = StringsMessages.PowerPoint.Toc.EditAgenda.ScriptedShapes.Shape2
                Return String.Format(StringsMessages.PowerPoint.Toc.EditAgenda.ScriptedShapes.DisplayShape, shapeName)
            End Get
        End Property

        Protected Overrides Function InnerGetValue() As Boolean
            ' Any CustomAlgoOptions type other than ScriptedSpecificAlgoOptions makes CType throw
            ' InvalidCastException. Nothing fails on the member access.
            Return CType(TocOptions.CustomAlgoOptions, CustomAlgo.TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions).Sh2SubSecDividerOptions.UseShapeInDividers
        End Function

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            ' Writes the subsection-level Shape2 flag only; Sh2SecDividerOptions is left
            ' untouched.
            CType(TocOptions.CustomAlgoOptions, CustomAlgo.TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions).Sh2SubSecDividerOptions.UseShapeInDividers = newValue
        End Sub
    End Class
End Namespace
