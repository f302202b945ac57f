' Exposes, as a Boolean option, whether the first scripted shape is used in section dividers. It
' reads and writes that flag inside the scripted algorithm options held by the shared TOC options.
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.CustomAlgo
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.CustomAlgo.TocAlgoScriptedShapes

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Section.ScriptedShapes
    Public Class DisplaySectionShape1ViewModel
        Inherits TocOptionViewModelBase(Of Boolean)

        Sub New(valueUpdateCommand As ValueUpdateCommands.IValueUpdateCommand(Of Boolean), tocOptions As PowerpointToolbox.TOCV3.TocContentOptions)
            MyBase.New(valueUpdateCommand, tocOptions)
        End Sub

        Public Overrides ReadOnly Property Description As String
            Get
                Dim shape1Title = LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.ScriptedShapes.Shape1
                ' The localized display template is filled with the localized shape name.
                Return String.Format(LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.ScriptedShapes.DisplayShape, shape1Title)
            End Get
        End Property

        Protected Overrides Function InnerGetValue() As Boolean
            ' Both accessors cast CustomAlgoOptions to ScriptedSpecificAlgoOptions, so this option
            ' works only while that is the active options type. Any other type makes DirectCast
            ' throw InvalidCastException.
            Return DirectCast(TocOptions.CustomAlgoOptions, ScriptedSpecificAlgoOptions).Sh1SecDividerOptions.UseShapeInDividers
        End Function

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            DirectCast(TocOptions.CustomAlgoOptions, ScriptedSpecificAlgoOptions).Sh1SecDividerOptions.UseShapeInDividers = newValue
        End Sub
    End Class
End Namespace
