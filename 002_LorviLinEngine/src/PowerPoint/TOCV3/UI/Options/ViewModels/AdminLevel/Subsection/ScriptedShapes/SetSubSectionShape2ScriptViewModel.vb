' Binds a String option to the script of Sh2SubSecDividerOptions in the scripted-shapes algorithm
' options, reached by casting TocOptions.CustomAlgoOptions to ScriptedSpecificAlgoOptions. The
' text is stored exactly as given, apart from the section-level Shape2 script.
Imports StringsMessages = LorviLin.Common.Language.Messages
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Subsection.ScriptedShapes
    Public Class SetSubSectionShape2ScriptViewModel : Inherits TocOptionViewModelBase(Of String)
        Sub New(valueUpdateCommand As LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands.IValueUpdateCommand(Of String), tocOptions As PowerpointToolbox.TOCV3.TocContentOptions)
            MyBase.New(valueUpdateCommand, tocOptions)
        End Sub

        ''' <summary>
        ''' The same Script label as every other script view model, set once at construction.
        ''' </summary>
        Public Overrides ReadOnly Property Description As String = StringsMessages.PowerPoint.Toc.EditAgenda.ScriptedShapes.Script

        Protected Overrides Function InnerGetValue() As String
            Return CType(TocOptions.CustomAlgoOptions, CustomAlgo.TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions).Sh2SubSecDividerOptions.script
        End Function

        Protected Overrides Sub InnerSetValue(newValue As String)
            ' Stores the text unchanged, empty or Nothing included. The cast throws
            ' InvalidCastException for any other CustomAlgoOptions type.
            CType(TocOptions.CustomAlgoOptions, CustomAlgo.TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions).Sh2SubSecDividerOptions.script = newValue
        End Sub
    End Class
End Namespace
