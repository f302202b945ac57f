' Binds a String option to the script of Sh3SecDividerOptions in the scripted-shapes algorithm
' options, reached by casting TocOptions.CustomAlgoOptions to ScriptedSpecificAlgoOptions. The
' text is stored exactly as given.
Imports StringsMessages = LorviLin.Common.Language.Messages
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Section.ScriptedShapes
    Public Class SetSectionShape3ScriptViewModel : Inherits TocOptionViewModelBase(Of String)
        Sub New(valueUpdateCommand As LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands.IValueUpdateCommand(Of String), tocOptions As PowerpointToolbox.TOCV3.TocContentOptions)
            MyBase.New(valueUpdateCommand, tocOptions)
        End Sub

        ''' <summary>
        ''' Same fixed Script label as the Shape1 and Shape2 script view models, assigned once at
        ''' construction.
        ''' </summary>
        Public Overrides ReadOnly Property Description As String = StringsMessages.PowerPoint.Toc.EditAgenda.ScriptedShapes.Script

        Protected Overrides Function InnerGetValue() As String
            Return CType(TocOptions.CustomAlgoOptions, CustomAlgo.TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions).Sh3SecDividerOptions.script
        End Function

        Protected Overrides Sub InnerSetValue(newValue As String)
            ' Stores the text unchanged, including empty or Nothing. A non-scripted
            ' CustomAlgoOptions throws InvalidCastException here, as in the getter.
            CType(TocOptions.CustomAlgoOptions, CustomAlgo.TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions).Sh3SecDividerOptions.script = newValue
        End Sub
    End Class
End Namespace
