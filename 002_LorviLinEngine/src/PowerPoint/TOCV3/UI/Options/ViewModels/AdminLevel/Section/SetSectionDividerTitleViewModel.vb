' Binds a String option to the SlideTitle of SectionSlideOptions in the TocContentOptions given to
' the constructor. The text is read and written directly on that shared object, without trimming
' or checks.
Imports StringsMessages = LorviLin.Common.Language.Messages

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Section
    Public Class SetSectionDividerTitleViewModel : Inherits TocOptionViewModelBase(Of String)
        Sub New(valueUpdateCommand As ValueUpdateCommands.IValueUpdateCommand(Of String), tocOptions As PowerpointToolbox.TOCV3.TocContentOptions)
            MyBase.New(valueUpdateCommand, tocOptions)
        End Sub

        Public Overrides ReadOnly Property Description As String = StringsMessages.PowerPoint.Toc.EditAgenda.SectionOptions.SectionDividerTitle

        Protected Overrides Function InnerGetValue() As String
            Return TocOptions.SectionSlideOptions.SlideTitle
        End Function

        Protected Overrides Sub InnerSetValue(newValue As String)
            ' Stores the title as given, including an empty string or Nothing.
            TocOptions.SectionSlideOptions.SlideTitle = newValue
        End Sub
    End Class
End Namespace
