' Binds a Boolean option to the containsAppendix flag of SectionSlideOptions inside the
' TocContentOptions given to the constructor. Reads and writes go straight to that shared object,
' with no copy or check. The Subsection namesake does the same on SubSectionSlideOptions.
Imports StringsMessages = LorviLin.Common.Language.Messages

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Section
    Public Class DisplayAppendixSectionsViewModel : Inherits TocOptionViewModelBase(Of Boolean)
        Sub New(updateCommand As ValueUpdateCommands.IValueUpdateCommand(Of Boolean), tocOptions As PowerpointToolbox.TOCV3.TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub

        Public Overrides ReadOnly Property Description As String = StringsMessages.PowerPoint.Toc.EditAgenda.DisplayAppendixSections

        Protected Overrides Function InnerGetValue() As Boolean
            Return TocOptions.SectionSlideOptions.containsAppendix
        End Function

        ''' <summary>
        ''' The write lands on the shared options object, so any other holder of the same
        ''' TocContentOptions sees the new value at once.
        ''' </summary>
        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            TocOptions.SectionSlideOptions.containsAppendix = newValue
        End Sub
    End Class
End Namespace
