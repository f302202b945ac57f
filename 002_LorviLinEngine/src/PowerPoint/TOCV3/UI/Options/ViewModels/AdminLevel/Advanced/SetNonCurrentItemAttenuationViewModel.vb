' Exposes one Single option mapped to nonCurrentItemAttenuation.Shading in the shared
' TocContentOptions. Unlike the spacing view models, its label comes from
' GenerateDescriptionWithDecimalNumberBetweenZeroAndOne, and it overrides MinValue and MaxValue to
' 0 and 1. The getter and setter follow the same path, so the stored Single is the value read
' back.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.Helpers
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Common.Language

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced
    Public Class SetNonCurrentItemAttenuationViewModel
        Inherits SingleTocOptionViewModelBase

        Public Overrides ReadOnly Property Description As String = OptionDescriptionHelper.GenerateDescriptionWithDecimalNumberBetweenZeroAndOne(Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.Attenuation)

        Protected Overrides Sub InnerSetValue(newValue As Single)
            ' This setter itself does not clamp. A value such as 1.5 is stored unchanged if it
            ' reaches this point.
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.nonCurrentItemAttenuation.Shading = newValue
        End Sub

        Protected Overrides Function InnerGetValue() As Single
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.nonCurrentItemAttenuation.Shading
        End Function

        Public Sub New(updateCommand As IValueUpdateCommand(Of Single), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub

        ''' <summary>
        ''' These nullable bounds override the base properties with 0 and 1. This matches the
        ''' zero-to-one wording of the description, for example allowing 0.5 and excluding 1.2.
        ''' </summary>
        Public Overrides Property MinValue As Single? = 0
        Public Overrides Property MaxValue As Single? = 1
    End Class
End Namespace
