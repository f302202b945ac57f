' Binds a String option to the script of Sh3SubSecDividerOptions in the scripted-shapes algorithm
' options, reached by casting TocOptions.CustomAlgoOptions to ScriptedSpecificAlgoOptions. The
' text is stored exactly as given, apart from the section-level Shape3 script.
Imports StringsMessages = LorviLin.Common.Language.Messages
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Subsection.ScriptedShapes
    Public Class SetSubSectionShape3ScriptViewModel : Inherits TocOptionViewModelBase(Of String)
        Sub New(valueUpdateCommand As LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands.IValueUpdateCommand(Of String), tocOptions As PowerpointToolbox.TOCV3.TocContentOptions)
            MyBase.New(valueUpdateCommand, tocOptions)
        End Sub

        ''' <summary>
        ''' The same fixed Script label as the other script view models; the edited field is the
        ''' only difference.
        ''' </summary>
        Public Overrides ReadOnly Property Description As String = StringsMessages.PowerPoint.Toc.EditAgenda.ScriptedShapes.Script

        Protected Overrides Function InnerGetValue() As String
            Return CType(TocOptions.CustomAlgoOptions, CustomAlgo.TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions).Sh3SubSecDividerOptions.script
        End Function

        Protected Overrides Sub InnerSetValue(newValue As String)
            ' Stores the text as is, empty or Nothing included. A CustomAlgoOptions of another
            ' type throws InvalidCastException, as in the getter.
            CType(TocOptions.CustomAlgoOptions, CustomAlgo.TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions).Sh3SubSecDividerOptions.script = newValue
        End Sub
    End Class
End Namespace
