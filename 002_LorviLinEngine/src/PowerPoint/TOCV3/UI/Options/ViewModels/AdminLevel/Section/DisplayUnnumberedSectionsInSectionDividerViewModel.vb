' Binds a Boolean option to the containsUnnumberedSections flag of SectionSlideOptions in the
' TocContentOptions given to the constructor. The label comes from the DisplayUnnumberedSections
' message, although the class name refers to the section divider. Reads and writes go straight to
' the shared options object.
Imports StringsMessages = LorviLin.Common.Language.Messages

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Section
    Public Class DisplayUnnumberedSectionsInSectionDividerViewModel : Inherits TocOptionViewModelBase(Of Boolean)
        Sub New(updateCommand As ValueUpdateCommands.IValueUpdateCommand(Of Boolean), tocOptions As PowerpointToolbox.TOCV3.TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub

        Public Overrides ReadOnly Property Description As String = StringsMessages.PowerPoint.Toc.EditAgenda.DisplayUnnumberedSections

        ''' <summary>
        ''' The value is read live from SectionSlideOptions on every call, so nothing is cached in
        ''' this view model.
        ''' </summary>
        Protected Overrides Function InnerGetValue() As Boolean
            Return TocOptions.SectionSlideOptions.containsUnnumberedSections
        End Function

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            TocOptions.SectionSlideOptions.containsUnnumberedSections = newValue
        End Sub
    End Class
End Namespace
