' Binds a Boolean option to the ContainsOtherSubsections flag of SubSectionSlideOptions in the
' shared TocContentOptions. The Section counterpart writes a flag spelled ContainsOthersSubsection
' on SectionSlideOptions, so the names must not be swapped.
Imports StringsMessages = LorviLin.Common.Language.Messages

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Subsection
    Public Class DisplayOtherSubsectionsViewModel : Inherits TocOptionViewModelBase(Of Boolean)
        Sub New(valueUpdateCommand As ValueUpdateCommands.IValueUpdateCommand(Of Boolean), tocOptions As PowerpointToolbox.TOCV3.TocContentOptions)
            MyBase.New(valueUpdateCommand, tocOptions)
        End Sub

        Public Overrides ReadOnly Property Description As String = StringsMessages.PowerPoint.Toc.EditAgenda.DisplayOtherSubsections

        Protected Overrides Function InnerGetValue() As Boolean
            ' Note the spelling ContainsOtherSubsections on this type, unlike
            ' ContainsOthersSubsection on SectionSlideOptions.
            Return TocOptions.SubSectionSlideOptions.ContainsOtherSubsections
        End Function

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            TocOptions.SubSectionSlideOptions.ContainsOtherSubsections = newValue
        End Sub
    End Class
End Namespace
