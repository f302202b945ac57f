' Binds a Boolean option to the ContainsOtherSections flag of SectionSlideOptions inside the
' TocContentOptions given to the constructor. Reads and writes go straight to that shared object.
' The Subsection namesake targets SubSectionSlideOptions instead.
Imports StringsMessages = LorviLin.Common.Language.Messages

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Section
    Public Class DisplayOtherSectionsViewModel : Inherits TocOptionViewModelBase(Of Boolean)
        Sub New(updateCommand As ValueUpdateCommands.IValueUpdateCommand(Of Boolean), tocOptions As PowerpointToolbox.TOCV3.TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub

        Public Overrides ReadOnly Property Description As String = StringsMessages.PowerPoint.Toc.EditAgenda.DisplayOtherSections

        Protected Overrides Function InnerGetValue() As Boolean
            Return TocOptions.SectionSlideOptions.ContainsOtherSections
        End Function

        ''' <summary>
        ''' Assigns the flag directly and keeps no local copy, so InnerGetValue always reflects the
        ''' options object's current state.
        ''' </summary>
        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            TocOptions.SectionSlideOptions.ContainsOtherSections = newValue
        End Sub
    End Class
End Namespace
