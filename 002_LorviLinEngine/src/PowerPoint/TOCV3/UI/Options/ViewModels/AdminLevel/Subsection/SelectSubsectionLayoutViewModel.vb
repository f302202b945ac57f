' Chooses the layout used for subsection divider slides, reusing the layout selection logic of its
' base and supplying only the subsection specifics. GetTocLayout points at the subsection entry of
' UsedSlideLayouts, and OnValueChanged pushes the choice to the presentation.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.Options.UsedLayouts
Imports LorviLin.Engine.Tools.UI.WPF.Layout

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Subsection
    Public Class SelectSubsectionLayoutViewModel
        Inherits SelectTocLayoutViewModel

        Public Overrides ReadOnly Property Description As String = Common.Language.Messages.PowerPoint.Toc.EditAgenda.SubsectionOptions.ChooseSubsectionLayout

        Public Sub New(presentationAsTocItem As IPresentationAsTocItem, updateValueCommand As IValueUpdateCommand(Of ITocOptionChoice(Of LayoutViewModel)), choiceProvider As ITocOptionChoiceProvider(Of LayoutViewModel))
            MyBase.New(presentationAsTocItem, updateValueCommand, choiceProvider)
        End Sub

        Protected Overrides Function GetTocLayout() As TocLayout
            Return UsedSlideLayouts.SubsectionLayout
        End Function

        Protected Overrides Sub OnValueChanged()
            ' Subsection slide layouts are updated first; only then is the layout prepared for
            ' editing with the subsection divider template type.
            UsedSlideLayouts.UpDateSubSectionSlidesLayouts(PresentationAsTocItem)

            PrepareLayoutForEdition(TocTemplateShape.TemplateUseType.SubSectionDivider)
        End Sub
    End Class
End Namespace
