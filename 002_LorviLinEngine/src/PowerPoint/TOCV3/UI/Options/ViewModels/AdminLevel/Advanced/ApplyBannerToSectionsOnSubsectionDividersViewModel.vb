' Binds one Boolean advanced option to ApplyToSectionsOnSubSectionDividers on the current-item
' format of the shared TocContentOptions. This format object is the same one written by the
' banner-on-subsections and bold-current-section view models, so all three edit one object. The
' update command and options are handed to the base constructor untouched.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Common.Language

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced
    Public Class ApplyBannerToSectionsOnSubsectionDividersViewModel
        Inherits TocOptionViewModelBase(Of Boolean)

        Public Overrides ReadOnly Property Description As String = Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.ApplyBannerToSectionsOnSubsectionDividers

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            ' This writes straight into the shared format object. Any other holder of the same
            ' TocContentOptions sees the new value at once.
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.currentItemFormat.ApplyToSectionsOnSubSectionDividers = newValue
        End Sub

        Protected Overrides Function InnerGetValue() As Boolean
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.currentItemFormat.ApplyToSectionsOnSubSectionDividers
        End Function

        Public Sub New(updateCommand As IValueUpdateCommand(Of Boolean), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub
    End Class
End Namespace
