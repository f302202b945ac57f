' Exposes one Single spacing value for section divider slides, stored in
' ManualSpacingSections.SpaceBeforeSections under ManVerticalSpacing. Its label text matches the
' agenda-slide and subsection-divider versions exactly. What separates this class is the
' ManualSpacingSections group, which both overrides must keep naming. The update command and
' options pass to the base constructor unchanged.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Common.Language
Imports LorvilinProvider=LorviLin.Engine.PowerPoint.TOCV3.UI.Options.Helpers.OptionDescriptionHelper
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced.ManualVerticalSpacing
    Public Class SetSectionDividerSpaceBeforeSections
        Inherits SingleTocOptionViewModelBase

        ''' <summary>
        ''' The label is the SpaceBeforeSections message formatted by
        ''' GenerateDescriptionWithDecimalNumber. It is built once per instance.
        ''' </summary>
        Public Overrides ReadOnly Property Description As String = LorvilinProvider.GenerateDescriptionWithDecimalNumber(Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SpaceBeforeSections)


        Protected Overrides Sub InnerSetValue(newValue As Single)
            ' Writing through ManualSpacingSections leaves the agenda-slide value in ManualSpacing
            ' untouched, even though both fields have the same name.
            TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ManVerticalSpacing.ManualSpacingSections.SpaceBeforeSections = newValue
        End Sub

        Protected Overrides Function InnerGetValue() As Single
            Return TocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ManVerticalSpacing.ManualSpacingSections.SpaceBeforeSections
        End Function

        Public Sub New(updateCommand As IValueUpdateCommand(Of Single), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub

    End Class
End Namespace
