' Binds a Boolean option to the ContainsOtherSections flag of SubSectionSlideOptions in the shared
' TocContentOptions. It mirrors the Section namesake, which edits SectionSlideOptions. Values are
' read and written directly, with no caching.
Imports StringsMessages = LorviLin.Common.Language.Messages

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Subsection
    Public Class DisplayOtherSectionsViewModel : Inherits TocOptionViewModelBase(Of Boolean)
        Sub New(valueUpdateCommand As ValueUpdateCommands.IValueUpdateCommand(Of Boolean), tocOptions As PowerpointToolbox.TOCV3.TocContentOptions)
            MyBase.New(valueUpdateCommand, tocOptions)
        End Sub

        Public Overrides ReadOnly Property Description As String = StringsMessages.PowerPoint.Toc.EditAgenda.DisplayOtherSections

        Protected Overrides Function InnerGetValue() As Boolean
            Return TocOptions.SubSectionSlideOptions.ContainsOtherSections
        End Function

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            ' Affects the subsection slide options only; the section-level flag of the same name
            ' is a separate value.
            TocOptions.SubSectionSlideOptions.ContainsOtherSections = newValue
        End Sub
    End Class
End Namespace
