' Binds a Boolean option to the ContainsOthersSubsection flag of SectionSlideOptions in the shared
' TocContentOptions. The Subsection counterpart writes ContainsOtherSubsections on
' SubSectionSlideOptions, so the two flags carry different names.
Imports StringsMessages = LorviLin.Common.Language.Messages

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Section
    Public Class DisplayOtherSubsectionsViewModel : Inherits TocOptionViewModelBase(Of Boolean)
        Sub New(updateCommand As ValueUpdateCommands.IValueUpdateCommand(Of Boolean), tocOptions As PowerpointToolbox.TOCV3.TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub

        Public Overrides ReadOnly Property Description As String = StringsMessages.PowerPoint.Toc.EditAgenda.DisplayOtherSubsections

        Protected Overrides Function InnerGetValue() As Boolean
            ' The property name is ContainsOthersSubsection here, while SubSectionSlideOptions
            ' uses ContainsOtherSubsections. A rename must keep each spelling on its own type.
            Return TocOptions.SectionSlideOptions.ContainsOthersSubsection
        End Function

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            TocOptions.SectionSlideOptions.ContainsOthersSubsection = newValue
        End Sub
    End Class
End Namespace
