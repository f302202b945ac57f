' Binds a Boolean option to the containsAppendix flag of SubSectionSlideOptions in the
' TocContentOptions given to the constructor. It is the subsection-divider twin of the Section
' class of the same name, which writes SectionSlideOptions instead. Reads and writes go straight
' to the shared object.
Imports StringsMessages = LorviLin.Common.Language.Messages

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Subsection
    Public Class DisplayAppendixSectionsViewModel : Inherits TocOptionViewModelBase(Of Boolean)
        Sub New(valueUpdateCommand As ValueUpdateCommands.IValueUpdateCommand(Of Boolean), tocOptions As PowerpointToolbox.TOCV3.TocContentOptions)
            MyBase.New(valueUpdateCommand, tocOptions)
        End Sub

        Public Overrides ReadOnly Property Description As String = StringsMessages.PowerPoint.Toc.EditAgenda.DisplayAppendixSections

        Protected Overrides Function InnerGetValue() As Boolean
            Return TocOptions.SubSectionSlideOptions.containsAppendix
        End Function

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            ' Only the subsection slide options change here; the section-level appendix flag stays
            ' independent.
            TocOptions.SubSectionSlideOptions.containsAppendix = newValue
        End Sub
    End Class
End Namespace
