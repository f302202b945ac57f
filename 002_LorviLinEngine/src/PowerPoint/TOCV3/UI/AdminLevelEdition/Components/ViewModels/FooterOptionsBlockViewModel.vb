' Backs the footer options block of the agenda editor with two rich-text sources, one for the
' footer content and one for the date content. Each source wraps a string option view model bound
' to the presentation's TOC options and footer wrapper. Both share one validation rule set built
' around FooterScriptIsValid. The shape-picker command opens a SelectFooterComponentWindow for
' whichever source the view passes in, and Refresh re-runs validation on both sources.
Imports LorviLin.Common
Imports LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.UI.Validation
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Controls.Validation
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Footers

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels
Public Class FooterOptionsBlockViewModel
    ''' <summary>
    ''' Holds the most recently opened picker window, so that opening a new one closes the previous
    ''' one and at most one picker from this block stays open.
    ''' </summary>
    Private _openShapeSelectionWindow As AdminLevelEdition.Components.Views.SelectFooterComponentWindow


    ''' <summary>
    ''' The command parameter must be an object array whose first item is the target rich-text
    ''' source and whose second item is the boxed Integer cursor position; any other parameter fails
    ''' the casts.
    ''' </summary>
    Public Property LinkToShapeCommand As ActionCommand = New ActionCommand(Sub(o As Object) LinkToShape(DirectCast(o, Object())), True, "Shape picker")
    Public ReadOnly Property DateContentAsRichTextBoxPartsSource As StringOptionAsRichTextBoxPartsSourceViewModel

    Public ReadOnly Property FooterContentAsRichTextBoxPartsSource As StringOptionAsRichTextBoxPartsSourceViewModel

    Public Sub New(presentationAsTocItem As PowerpointToolbox.TOCV3.IPresentationAsTocItem, footerWrapper As PowerpointToolbox.TOCV3.FooterWrapper, updateCommandFactory As UpdateCommandFactory)

        Dim stringValueUpdateCmd As IValueUpdateCommand(Of String) = updateCommandFactory.Create(Of String)

        ' A single rule set instance is reused by both sources below, each wrapped in its own
        ' SingleDataValidation.
        Dim validation As TextValidationRuleSet = New TextValidationRuleSet(New IValidationRule() {
                            New FooterScriptIsValid(presentationAsTocItem)
                        })


        _FooterContentAsRichTextBoxPartsSource = New StringOptionAsRichTextBoxPartsSourceViewModel(
                        New SetFootersContentViewModel(stringValueUpdateCmd, presentationAsTocItem.tocOptions, footerWrapper),
                        New SingleDataValidation(validation), Nothing, 0)

        _DateContentAsRichTextBoxPartsSource = New StringOptionAsRichTextBoxPartsSourceViewModel(
                        New SetDateContentViewModel(stringValueUpdateCmd, presentationAsTocItem.tocOptions, footerWrapper),
                        New SingleDataValidation(validation), Nothing, 0)

    End Sub

    Private Sub LinkToShape(parameters As IEnumerable)
        ' Clears the current PowerPoint selection first, because the picker view model reads the
        ' active selection when it is constructed, so the picker opens with no shape chosen; the
        ' null-conditional calls skip this when no window is active.
        Engine.PowerPoint.Application.TryGetActiveWindow()?.Selection?.Unselect()
        Dim stringOptionAsRichTextBoxPartsSourceViewModel As StringOptionAsRichTextBoxPartsSourceViewModel =
            DirectCast(parameters(0), StringOptionAsRichTextBoxPartsSourceViewModel)
        Dim cursorPosition As Integer = DirectCast(parameters(1), Integer)
        ' Compares the exact runtime type, so only SetDateContentViewModel itself counts as the
        ' date box and every other source gets the footers title.
        Dim isDateTextBox As Boolean =
            stringOptionAsRichTextBoxPartsSourceViewModel.StringOptionViewModel.GetType Is
            GetType(LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Footers.SetDateContentViewModel)
        Dim app = Engine.PowerPoint.Application
        Dim windowTitle As String = If(isDateTextBox, FooterOptions.SelectFooterComponentWindow.DateWindowTitle, FooterOptions.SelectFooterComponentWindow.FootersWindowTitle)
        Dim selectFooterComponentWindowViewModel As New SelectFooterComponentWindowViewModel(app,
                                                                                             stringOptionAsRichTextBoxPartsSourceViewModel,
                                                                                             cursorPosition,
                                                                                             windowTitle)
        Dim selectFooterComponentWindow As New Views.SelectFooterComponentWindow(app,
                                                                                 app.TryGetActiveWindow(),
                                                                                 selectFooterComponentWindowViewModel)
        ' Closing the earlier window before storing and showing the new one keeps a single picker
        ' open; Show is non-modal, so this method returns at once.
        _openShapeSelectionWindow?.Close()
        _openShapeSelectionWindow = selectFooterComponentWindow
        selectFooterComponentWindow.Show()
    End Sub

    ''' <summary>
    ''' Re-runs CheckValue on both sources so their validation state matches the current options.
    ''' </summary>
    Friend Sub Refresh()
        FooterContentAsRichTextBoxPartsSource.CheckValue()
        DateContentAsRichTextBoxPartsSource.CheckValue()
    End Sub
End Class
End Namespace
