' Specialises the shared TOC layout selector for section divider slides. GetTocLayout points the
' base at the SectionLayout entry of UsedSlideLayouts in the TOC options. After the value changes,
' the section slides' layouts are updated for the presentation first, and only then is the layout
' prepared for editing as a SectionDivider template. Everything else, including the choice list,
' comes from SelectTocLayoutViewModel.
Imports StringsMessages = LorviLin.Common.Language.Messages
Imports LorviLin.Engine.Tools.UI.WPF.Layout
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerpointToolbox
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Section
    Public Class SelectSectionLayoutViewModel : Inherits SelectTocLayoutViewModel
        Sub New(presentationAsTocItem As IPresentationAsTocItem, updateValueCommand As IValueUpdateCommand(Of ITocOptionChoice(Of LayoutViewModel)), choiceProvider As ITocOptionChoiceProvider(Of LayoutViewModel))
            MyBase.New(presentationAsTocItem, updateValueCommand, choiceProvider)
        End Sub

        ''' <summary>
        ''' Tells the base which layout entry this selector edits; returning another entry would
        ''' make the selector read and change that layout instead.
        ''' </summary>
        Protected Overrides Function GetTocLayout() As PowerpointToolbox.TOCV3.Options.UsedLayouts.TocLayout
            Return TocOptions.UsedSlideLayouts.SectionLayout
        End Function

        ''' <summary>
        ''' Order matters: the section slides are relaid out from the new choice before the layout
        ''' is prepared for editing, so that preparation sees the updated layouts.
        ''' </summary>
        Protected Overrides Sub OnValueChanged()
            UsedSlideLayouts.UpdateSectionSlidesLayouts(PresentationAsTocItem, False)
            ' The SectionDivider use type limits the editing preparation to section-divider
            ' template shapes.
            PrepareLayoutForEdition(TocTemplateShape.TemplateUseType.SectionDivider)
        End Sub

        Public Overrides ReadOnly Property Description As String = StringsMessages.PowerPoint.Toc.EditAgenda.SectionOptions.ChooseSectionLayout
    End Class
End Namespace
