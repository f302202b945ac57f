' Binds a String option to the script of Sh1SubSecDividerOptions in the scripted-shapes algorithm
' options, reached by casting TocOptions.CustomAlgoOptions to ScriptedSpecificAlgoOptions. The
' text is stored exactly as given, separately from the section-level Shape1 script.
Imports StringsMessages = LorviLin.Common.Language.Messages
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Subsection.ScriptedShapes
    Public Class SetSubSectionShape1ScriptViewModel : Inherits TocOptionViewModelBase(Of String)
        Sub New(valueUpdateCommand As LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands.IValueUpdateCommand(Of String), tocOptions As PowerpointToolbox.TOCV3.TocContentOptions)
            MyBase.New(valueUpdateCommand, tocOptions)
        End Sub

        ''' <summary>
        ''' The fixed Script label is shared by all six script view models; only the target field
        ''' tells them apart.
        ''' </summary>
        Public Overrides ReadOnly Property Description As String = StringsMessages.PowerPoint.Toc.EditAgenda.ScriptedShapes.Script

        Protected Overrides Function InnerGetValue() As String
            Return CType(TocOptions.CustomAlgoOptions, CustomAlgo.TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions).Sh1SubSecDividerOptions.script
        End Function

        Protected Overrides Sub InnerSetValue(newValue As String)
            ' No check or trimming, so empty text or Nothing is stored as is. A non-scripted
            ' options type throws InvalidCastException.
            CType(TocOptions.CustomAlgoOptions, CustomAlgo.TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions).Sh1SubSecDividerOptions.script = newValue
        End Sub
    End Class
End Namespace
