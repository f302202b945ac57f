' Binds the appendix layout chooser to TocOptions.UsedSlideLayouts.AppendixLayout and leaves
' choice handling to SelectTocLayoutViewModel. After a change it only refreshes the appendix slide
' layouts from the presentation, without the Toc-template preparation step that the agenda slide
' chooser adds.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.Options.UsedLayouts
Imports LorviLin.Engine.Tools.UI.WPF.Layout

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Appendix
    Public Class SelectAppendixLayoutViewModel
        Inherits SelectTocLayoutViewModel

        Public Overrides ReadOnly Property Description As String = ""

        Public Sub New(presentationAsTocItem As IPresentationAsTocItem,
                       updateValueCommand As IValueUpdateCommand(Of ITocOptionChoice(Of LayoutViewModel)),
                       choiceProvider As ITocOptionChoiceProvider(Of LayoutViewModel))
            MyBase.New(presentationAsTocItem, updateValueCommand, choiceProvider)
        End Sub

        ''' <summary>
        ''' Reads the AppendixLayout that SectionOrSpecificLayoutForAppendixViewModel either clears
        ''' or fills from the section layout's names.
        ''' </summary>
        Protected Overrides Function GetTocLayout() As TocLayout
            Return TocOptions.UsedSlideLayouts.AppendixLayout
        End Function

        Protected Overrides Sub OnValueChanged()
            UsedSlideLayouts.UpdateAppendixSlidesLayouts(PresentationAsTocItem)
        End Sub
    End Class
End Namespace
