' Binds the layout chooser for agenda slides to TocOptions.UsedSlideLayouts.TocSlidesLayout and
' leaves choice handling to SelectTocLayoutViewModel. When the value changes, it refreshes the
' global TOC slide layouts from the presentation and then prepares the layout for editing as a Toc
' template.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.Options.UsedLayouts
Imports LorviLin.Engine.Tools.UI.WPF.Layout

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.AgendaSlide
    Public Class SelectAgendaSlideLayoutViewModel
        Inherits SelectTocLayoutViewModel

        ''' <summary>
        ''' A getter supplies this value, so the message is fetched on every access, unlike the
        ''' initialized Description properties of the sibling view models.
        ''' </summary>
        Public Overrides ReadOnly Property Description As String
            Get
                Return Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ChooseLayout
            End Get
        End Property

        Public Overrides ReadOnly Property ToolTip As String = Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ChooseLayoutToolTip

        Public Sub New(presentationAsTocItem As IPresentationAsTocItem,
                       updateValueCommand As IValueUpdateCommand(Of ITocOptionChoice(Of LayoutViewModel)),
                       choiceProvider As ITocOptionChoiceProvider(Of LayoutViewModel))
            MyBase.New(presentationAsTocItem, updateValueCommand, choiceProvider)
        End Sub

        Protected Overrides Function GetTocLayout() As TocLayout
            Return TocOptions.UsedSlideLayouts.TocSlidesLayout
        End Function

        ''' <summary>
        ''' The global layouts are refreshed first and the Toc-type preparation runs after that; the
        ''' appendix counterpart stops after its own refresh.
        ''' </summary>
        Protected Overrides Sub OnValueChanged()
            UsedSlideLayouts.UpDateGlobalTocSlidesLayouts(PresentationAsTocItem)
            PrepareLayoutForEdition(TocTemplateShape.TemplateUseType.Toc)
        End Sub
    End Class
End Namespace
