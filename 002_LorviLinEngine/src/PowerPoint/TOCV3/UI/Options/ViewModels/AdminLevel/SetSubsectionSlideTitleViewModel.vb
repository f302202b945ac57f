' Option view model that binds a text value to the slide title in the subsection slide options,
' reading and writing it directly on the TOC options.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel
Public Class SetSubsectionSlideTitleViewModel
    Inherits TocOptionViewModelBase(Of String)

    ''' <summary>
    ''' Set once per instance, when it is created, from the localized message resource.
    ''' </summary>
    Public Overrides ReadOnly Property Description As String = Messages.PowerPoint.Toc.EditAgenda.SubsectionOptions.SubsectionSlideTitle

    Public Sub New(valueUpdateCommand As IValueUpdateCommand(Of String),
                   tocOptions As PowerpointToolbox.TOCV3.TocContentOptions)
        MyBase.New(valueUpdateCommand, tocOptions)
    End Sub

    Protected Overrides Function InnerGetValue() As String
        Return TocOptions.SubSectionSlideOptions.SlideTitle
    End Function

    Protected Overrides Sub InnerSetValue(newValue As String)
        TocOptions.SubSectionSlideOptions.SlideTitle = newValue
    End Sub
End Class
End Namespace
