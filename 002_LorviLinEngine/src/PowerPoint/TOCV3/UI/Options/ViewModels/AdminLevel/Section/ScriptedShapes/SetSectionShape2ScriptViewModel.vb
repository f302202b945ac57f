' Binds a String option to the script of Sh2SecDividerOptions in the scripted-shapes algorithm
' options, reached by casting TocOptions.CustomAlgoOptions to ScriptedSpecificAlgoOptions. The
' text is stored exactly as given.
Imports StringsMessages = LorviLin.Common.Language.Messages
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Section.ScriptedShapes
    Public Class SetSectionShape2ScriptViewModel : Inherits TocOptionViewModelBase(Of String)
        Sub New(valueUpdateCommand As LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands.IValueUpdateCommand(Of String), tocOptions As PowerpointToolbox.TOCV3.TocContentOptions)
            MyBase.New(valueUpdateCommand, tocOptions)
        End Sub

        ''' <summary>
        ''' The label is identical to the other script view models and is set once, when the
        ''' instance is created.
        ''' </summary>
        Public Overrides ReadOnly Property Description As String = StringsMessages.PowerPoint.Toc.EditAgenda.ScriptedShapes.Script

        Protected Overrides Function InnerGetValue() As String
            Return CType(TocOptions.CustomAlgoOptions, CustomAlgo.TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions).Sh2SecDividerOptions.script
        End Function

        Protected Overrides Sub InnerSetValue(newValue As String)
            ' Stores the text unchanged, including empty or Nothing. The cast throws
            ' InvalidCastException if CustomAlgoOptions is another type.
            CType(TocOptions.CustomAlgoOptions, CustomAlgo.TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions).Sh2SecDividerOptions.script = newValue
        End Sub
    End Class
End Namespace
