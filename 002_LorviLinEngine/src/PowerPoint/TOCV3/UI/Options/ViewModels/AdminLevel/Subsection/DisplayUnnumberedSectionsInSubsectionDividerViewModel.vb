' Boolean option for whether unnumbered sections are listed on subsection dividers. Its value is
' stored in the containsUnnumberedSections member of SubSectionSlideOptions.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Subsection
    Public Class DisplayUnnumberedSectionsInSubsectionDividerViewModel
        Inherits TocOptionViewModelBase(Of Boolean)

        Public Overrides ReadOnly Property Description As String = Common.Language.Messages.PowerPoint.Toc.EditAgenda.DisplayUnnumberedSections

        Public Sub New(valueUpdateCommand As IValueUpdateCommand(Of Boolean), tocOptions As TocContentOptions)
            MyBase.New(valueUpdateCommand, tocOptions)
        End Sub

        Protected Overrides Function InnerGetValue() As Boolean
            ' The stored flag is read on each call rather than cached, so the result reflects the
            ' options object at that moment.
            Return TocOptions.SubSectionSlideOptions.containsUnnumberedSections
        End Function

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            TocOptions.SubSectionSlideOptions.containsUnnumberedSections = newValue
        End Sub
    End Class
End Namespace
