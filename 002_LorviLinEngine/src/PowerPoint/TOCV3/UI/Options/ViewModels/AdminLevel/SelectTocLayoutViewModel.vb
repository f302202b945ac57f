' Abstract base for choosing which slide layout a TOC role uses, where a layout is identified by
' its layout name and master name. Value is read by resolving the stored layout in the
' presentation and matching its full name among the offered choices. Setting Value skips an
' unchanged pair and checks that the layout still exists in the presentation. It then writes both
' names into the TocLayout entry that the subclass supplies through GetTocLayout and calls the
' subclass's OnValueChanged.
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.TocLayoutsPreparationForEdition
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.Options
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.UI.WPF.Layout
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel
''' <summary>
''' This view model can be used as soon as the TOC layout is selected between <see cref="LayoutViewModel"/>. <br/>
''' Like contained in branch diagram, ex; ContentLayout, NextLayout...
''' It retrieves every useful data from the <see cref="IPresentationAsTocItem"/> instance.
''' </summary>
Public MustInherit Class SelectTocLayoutViewModel
    Inherits TocOptionMultipleChoiceViewModelBase(Of LayoutViewModel)

    Protected ReadOnly PresentationAsTocItem As IPresentationAsTocItem
    Protected ReadOnly UsedSlideLayouts As UsedLayouts

    Public MustOverride Overrides ReadOnly Property Description As String

    Public Sub New(presentationAsTocItem As IPresentationAsTocItem,
                   updateValueCommand As IValueUpdateCommand(Of ITocOptionChoice(Of LayoutViewModel)),
                   choiceProvider As ITocOptionChoiceProvider(Of LayoutViewModel))
        ' The AllChoices instance becomes the filter that PossibleValues applies to the provider's
        ' choices.
        MyBase.New(updateValueCommand, choiceProvider, presentationAsTocItem.TocOptions, New AllChoices(Of LayoutViewModel))
        Me.UsedSlideLayouts = presentationAsTocItem.TocOptions.UsedSlideLayouts
        Me.PresentationAsTocItem = presentationAsTocItem
    End Sub

    Protected Overrides Function InnerGetValue() As ITocOptionChoice(Of LayoutViewModel)
        ' Yields Nothing when no offered choice has the resolved full name, for example when no
        ' layout is stored yet.
        Return PossibleValues.FirstOrDefault(Function(l) l.Value.FullName = GetTocLayoutFullName())
    End Function

    Protected Overrides Sub InnerSetValue(newValue As ITocOptionChoice(Of LayoutViewModel))
        Dim valueViewModel As LayoutViewModel = newValue.Value
        Dim currentLayout = GetTocLayout()
        ' When the master and layout names both match, nothing is written and OnValueChanged is
        ' not called.
        If currentLayout.DesignName = valueViewModel.MasterName AndAlso currentLayout.LayoutName = valueViewModel.LayoutName Then
            Exit Sub
        End If

        Dim layoutExists As Boolean = ContainsLayout(valueViewModel.LayoutName, valueViewModel.MasterName, PresentationAsTocItem.Pres)
        If Not layoutExists Then
            ' Notifies Value first, so bound controls re-read the stored layout, which is still
            ' unchanged. The exception then leaves the command chain, so any after-steps of the
            ' decorators, such as saving, are skipped.
            OnLayoutChanged()
            Throw New ErrorMessageException(String.Format(Messages.PowerPoint.Toc.EditAgenda.LayoutDoesNotExistAnymore,
                                                          valueViewModel.LayoutName, valueViewModel.MasterName))
        End If

        ' The two names are written only after the existence check has passed.
        currentLayout.LayoutName = valueViewModel.LayoutName
        currentLayout.DesignName = valueViewModel.MasterName
        OnValueChanged()
    End Sub

    Private Function GetTocLayoutFullName() As String
        Dim UsedSlideLayout = GetTocLayout()
        ' In Visual Basic, comparing with String.Empty is also true for Nothing, so a name that is
        ' either unset or empty yields Nothing.
        If UsedSlideLayout.LayoutName = String.Empty OrElse UsedSlideLayout.DesignName = String.Empty Then _
            Return Nothing

        ' Resolves the stored names against the presentation to get the layout's full name.
        Return UsedSlideLayout.GetLayoutFromPres(PresentationAsTocItem.Pres).FullName
    End Function

    Protected MustOverride Function GetTocLayout() As UsedLayouts.TocLayout
    Protected MustOverride Sub OnValueChanged()

    ''' <summary>
    ''' Raises a change notification for Value so that bindings re-read it. InnerSetValue also calls
    ''' it before rejecting a missing layout.
    ''' </summary>
    Public Sub OnLayoutChanged()
        NotifyPropertyChanged(NameOf(Value))
    End Sub

    Private Shared Function ContainsLayout(layoutName As String, masterName As String, pres As Microsoft.Office.Interop.PowerPoint.Presentation) As Boolean
        Dim customLayouts = pres.LayoutsList(True)
        ' A layout counts only when both its own name and its master's name match. The same layout
        ' name under a different master is not found.
        Dim layoutAlreadyInPres =
            customLayouts.Any(Function(customLayout) customLayout.Name = layoutName AndAlso customLayout.Design.Name = masterName)

        Return layoutAlreadyInPres
    End Function

    Protected Sub PrepareLayoutForEdition(tocLayoutType As TocTemplateShape.TemplateUseType)
        ' Builds a copier for this presentation and copies the design of the single layout of the
        ' given type.
        Dim tocCopier As New TocLayoutDesignCopier(PresentationAsTocItem, New LayoutTypeToContentAndTocLayoutsRetriever(PresentationAsTocItem))
        tocCopier.CopySingleLayoutDesign(tocLayoutType)
    End Sub
End Class
End Namespace
