' Exposes one Boolean advanced agenda option and maps it onto ApplyToSubSections of the
' current-item format inside the shared TocContentOptions. The constructor passes the update
' command and the options object to the base class unchanged. The getter and setter below reach
' that value through the same property chain. If the option is retargeted, both must be changed
' together, or the control would show one flag while writing another.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Common.Language

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced
    Public Class ApplyBannerOnSubsectionsViewModel
        Inherits TocOptionViewModelBase(Of Boolean)

        ''' <summary>
        ''' The localized text is read once, when the instance is built, because it is a read-only
        ''' auto-property initializer. A later language change will not update an instance that
        ''' already exists.
        ''' </summary>
        Public Overrides ReadOnly Property Description As String = Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.ApplyBannerOnSubsections

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            ' The value is stored exactly as given. This class does no validation and raises no
            ' change notification.
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.currentItemFormat.ApplyToSubSections = newValue
        End Sub

        Protected Overrides Function InnerGetValue() As Boolean
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.currentItemFormat.ApplyToSubSections
        End Function

        Public Sub New(updateCommand As IValueUpdateCommand(Of Boolean), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub
    End Class
End Namespace
