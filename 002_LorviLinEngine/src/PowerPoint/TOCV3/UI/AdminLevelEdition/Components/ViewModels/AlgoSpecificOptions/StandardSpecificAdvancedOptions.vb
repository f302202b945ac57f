' Groups the advanced-option view models for the standard algorithm into one object that is filled
' in a single constructor pass. Each of its 27 view models is built from the same tocOptions
' argument plus one of three update commands, picked by the type of value the option holds.
' Boolean serves on/off switches, Single serves weights, offsets, attenuation and spacing, and
' Integer serves colour components. The class has no logic beyond construction, and every property
' has a public setter, so a caller may still replace any view model afterwards.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Advanced.ManualVerticalSpacing
Imports LorviLin.Engine.PowerPointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels.AlgoSpecificOptions
    ''' <summary>
    ''' Properties are grouped by what they style: current-section emphasis, banner, line, font
    ''' colour, then manual spacing for section dividers and for subsection dividers.
    ''' </summary>
    Public Class StandardSpecificAdvancedOptions
        Public Property ApplyBoldFontForCurrentSectionViewModel As ApplyBoldFontForCurrentSectionViewModel
        Public Property InsertBannerViewModel As InsertBannerViewModel
        Public Property ApplyBannerOnSubsectionsViewModel As ApplyBannerOnSubsectionsViewModel
        Public Property ApplyBannerToSectionsOnSubsectionDividersViewModel As ApplyBannerToSectionsOnSubsectionDividersViewModel
        Public Property InsertLineViewModel As InsertLineViewModel
        Public Property SetLineWeightViewModel As SetLineWeightViewModel
        Public Property SetLineVerticalOffsetViewModel As SetLineVerticalOffsetViewModel
        Public Property SetLineHorizontalOffsetViewModel As SetLineHorizontalOffsetViewModel
        ''' <summary>
        ''' Line colour is split into separate R, G and B view models, each driven by the Integer
        ''' command; the banner and non-current-item colours below follow the same three-part
        ''' pattern.
        ''' </summary>
        Public Property SetLineRComponentViewModel As SetLineRComponentViewModel
        Public Property SetLineGComponentViewModel As SetLineGComponentViewModel
        Public Property SetLineBComponentViewModel As SetLineBComponentViewModel
        Public Property SetBannerRComponentViewModel As SetBannerRComponentViewModel
        Public Property SetBannerGComponentViewModel As SetBannerGComponentViewModel
        Public Property SetBannerBComponentViewModel As SetBannerBComponentViewModel
        Public Property UseSpecificFontColorViewModel As UseSpecificFontColorViewModel
        Public Property SetNonCurrentItemRComponentViewModel As SetNonCurrentItemRComponentViewModel
        Public Property SetNonCurrentItemGComponentViewModel As SetNonCurrentItemGComponentViewModel
        Public Property SetNonCurrentItemBComponentViewModel As SetNonCurrentItemBComponentViewModel
        ''' <summary>
        ''' Unlike the colour components beside it, attenuation is a Single value and so goes
        ''' through the Single command.
        ''' </summary>
        Public Property SetNonCurrentItemAttenuationViewModel As SetNonCurrentItemAttenuationViewModel

        ''' <summary>
        ''' Manual vertical spacing for section dividers is a Boolean switch plus three Single
        ''' spacing values, one each before sections, subsections and slides; the subsection-divider
        ''' group below mirrors this layout.
        ''' </summary>
        Public Property UseSectionDividerManualVerticalSpacing As UseSectionDividerManualVerticalSpacing
        Public Property SetSectionDividerSpaceBeforeSections As SetSectionDividerSpaceBeforeSections
        Public Property SetSectionDividerSpaceBeforeSubsections As SetSectionDividerSpaceBeforeSubsections
        Public Property SetSectionDividerSpaceBeforeSlides As SetSectionDividerSpaceBeforeSlides

        Public Property UseSubsectionDividerManualVerticalSpacing As UseSubsectionDividerManualVerticalSpacing
        Public Property SetSubsectionDividerSpaceBeforeSections As SetSubsectionDividerSpaceBeforeSections
        Public Property SetSubsectionDividerSpaceBeforeSubsections As SetSubsectionDividerSpaceBeforeSubsections
        Public Property SetSubsectionDividerSpaceBeforeSlides As SetSubsectionDividerSpaceBeforeSlides

        ''' <summary>
        ''' Builds every view model eagerly from the supplied arguments, with no check on them, so a
        ''' null tocOptions or command is handed as-is to each view model that takes it. All 27
        ''' receive the same tocOptions argument, and the view models of one value type share one
        ''' command argument: 8 Boolean, 10 Single and 9 Integer.
        ''' </summary>
        Public Sub New (tocOptions As TocContentOptions, booleanUpdateCommand As IValueUpdateCommand(Of Boolean), singleUpdateCommand As IValueUpdateCommand(Of Single), integerUpdateCommand As IValueUpdateCommand(Of Integer))

            ' Eight options are Boolean switches and take booleanUpdateCommand: this one, the four
            ' banner and line toggles, the specific-font-colour toggle and the two manual-spacing
            ' toggles.
            Me.ApplyBoldFontForCurrentSectionViewModel = New ApplyBoldFontForCurrentSectionViewModel(booleanUpdateCommand, tocOptions)
            Me.InsertBannerViewModel = New InsertBannerViewModel(booleanUpdateCommand, tocOptions)
            Me.ApplyBannerOnSubsectionsViewModel = New ApplyBannerOnSubsectionsViewModel(booleanUpdateCommand, tocOptions)
            Me.ApplyBannerToSectionsOnSubsectionDividersViewModel = New ApplyBannerToSectionsOnSubsectionDividersViewModel(booleanUpdateCommand, tocOptions)
            Me.InsertLineViewModel = New InsertLineViewModel(booleanUpdateCommand, tocOptions)
            ' Line weight and its two offsets are fractional measurements, so they use
            ' singleUpdateCommand.
            Me.SetLineWeightViewModel = New SetLineWeightViewModel(singleUpdateCommand, tocOptions)
            Me.SetLineVerticalOffsetViewModel = New SetLineVerticalOffsetViewModel(singleUpdateCommand, tocOptions)
            Me.SetLineHorizontalOffsetViewModel = New SetLineHorizontalOffsetViewModel(singleUpdateCommand, tocOptions)
            ' Colour channels for the line, banner and non-current items are Integer values and
            ' all go through integerUpdateCommand.
            Me.SetLineRComponentViewModel = New SetLineRComponentViewModel(integerUpdateCommand, tocOptions)
            Me.SetLineGComponentViewModel = New SetLineGComponentViewModel(integerUpdateCommand, tocOptions)
            Me.SetLineBComponentViewModel = New SetLineBComponentViewModel(integerUpdateCommand, tocOptions)
            Me.SetBannerRComponentViewModel = New SetBannerRComponentViewModel(integerUpdateCommand, tocOptions)
            Me.SetBannerGComponentViewModel = New SetBannerGComponentViewModel(integerUpdateCommand, tocOptions)
            Me.SetBannerBComponentViewModel = New SetBannerBComponentViewModel(integerUpdateCommand, tocOptions)
            Me.UseSpecificFontColorViewModel = New UseSpecificFontColorViewModel(booleanUpdateCommand, tocOptions)
            Me.SetNonCurrentItemRComponentViewModel = New SetNonCurrentItemRComponentViewModel(integerUpdateCommand, tocOptions)
            Me.SetNonCurrentItemGComponentViewModel = New SetNonCurrentItemGComponentViewModel(integerUpdateCommand, tocOptions)
            Me.SetNonCurrentItemBComponentViewModel = New SetNonCurrentItemBComponentViewModel(integerUpdateCommand, tocOptions)
            Me.SetNonCurrentItemAttenuationViewModel = New SetNonCurrentItemAttenuationViewModel(singleUpdateCommand, tocOptions)

            ' No view model here is given another one, so the construction order has no effect; it
            ' simply follows the property declarations, with each toggle before its three Single
            ' spacing values.
            Me.UseSectionDividerManualVerticalSpacing = New UseSectionDividerManualVerticalSpacing (booleanUpdateCommand, tocOptions)
            Me.SetSectionDividerSpaceBeforeSections = New SetSectionDividerSpaceBeforeSections(singleUpdateCommand, tocOptions)
            Me.SetSectionDividerSpaceBeforeSubsections = New SetSectionDividerSpaceBeforeSubsections(singleUpdateCommand, tocOptions)
            Me.SetSectionDividerSpaceBeforeSlides = New SetSectionDividerSpaceBeforeSlides(singleUpdateCommand, tocOptions)

            Me.UseSubsectionDividerManualVerticalSpacing = New UseSubsectionDividerManualVerticalSpacing (booleanUpdateCommand, tocOptions)
            Me.SetSubsectionDividerSpaceBeforeSections = New SetSubsectionDividerSpaceBeforeSections(singleUpdateCommand, tocOptions)
            Me.SetSubsectionDividerSpaceBeforeSubsections = New SetSubsectionDividerSpaceBeforeSubsections(singleUpdateCommand, tocOptions)
            Me.SetSubsectionDividerSpaceBeforeSlides = New SetSubsectionDividerSpaceBeforeSlides(singleUpdateCommand,tocOptions)
        End Sub

    End Class

End Namespace
