' Demonstrates each toaster variant. Each click handler builds a view model from the shared sample
' constants and hands it to a displayer taken from the Ninject kernel when the instance is
' created. The button and checkbox variants reuse the same two callbacks, which report the
' interaction in a message box. The spinner variant runs asynchronously: it waits two seconds
' after display, then completes the toaster with a success text.
Imports System.Threading.Tasks
Imports System.Windows
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.UI.WPF.Toasters
Imports LorviLin.Engine.Tools.UI.WPF.Toasters.ViewModels

Namespace Tools.DesignSystem.Expanders
Partial Public Class ToastersExpander

    Private Const YourTitle As String = "Your title"
    Private Const YourText As String = "Your text"
    Private Const YourCheckBoxText As String = "Your checkbox text"
    Private Const YourButtonText As String = "Your button text"
    Private Const IconResourceKey As String = "LibraryIconPpt"

    ''' <summary>
    ''' Used by both the button toaster and the checkbox-and-button toaster.
    ''' </summary>
    Private ReadOnly _buttonAction As Action = Sub() UserDialog.ShowMsgBox("You clicked on the toaster button")
    ''' <summary>
    ''' Receives the checkbox state, so True shows "You checked the toaster checkbox" and False
    ''' shows "You unchecked the toaster checkbox".
    ''' </summary>
    Private ReadOnly _checkBoxAction As Action(Of Boolean) = Sub(isChecked)
                                                                 UserDialog.ShowMsgBox($"You {If(isChecked, "checked", "unchecked")} the toaster checkbox")
                                                             End Sub

    ''' <summary>
    ''' Resolved in the field initializer, so the displayer exists before any click handler can run.
    ''' </summary>
    Private ReadOnly _toasterDisplayer As IToasterDisplayer = NinjectKernel.Get(Of IToasterDisplayer)()


    Private Sub ShowToaster(sender As Object, e As RoutedEventArgs)
        Dim toaster = New ToasterViewModel(YourText, YourTitle)
        _toasterDisplayer.Display(toaster, Nothing)
    End Sub

    Private Sub ShowToasterWithButton(sender As Object, e As RoutedEventArgs)
        Dim toaster = New ToasterWithButtonViewModel(YourTitle, YourText, YourButtonText, _buttonAction)
        _toasterDisplayer.Display(toaster, Nothing)
    End Sub


    Private Sub ShowToasterWithCheckbox(sender As Object, e As RoutedEventArgs)
        Dim toaster = New ToasterWithCheckBoxViewModel(YourTitle, YourText, YourCheckBoxText, _checkBoxAction)
        _toasterDisplayer.Display(toaster, Nothing)
    End Sub

    Private Sub ShowToasterWithSpinner(sender As Object, e As RoutedEventArgs)
        ' An event handler cannot await the task, so it starts the async work and passes the task
        ' to FireAndForget, and the UI handler returns at once.
        ShowToasterWithSpinnerAsync().FireAndForget(Nothing)
    End Sub

    Private Async Function ShowToasterWithSpinnerAsync() As Task
        Dim toaster = New ToasterWithSpinnerViewModel(YourText, YourTitle)
        ' The awaited result is the handle that is later used to complete this toaster.
        Dim completableToaster = Await _toasterDisplayer.DisplayWithSpinner(toaster, Nothing)
        ' Waits 2000 ms after the toaster is displayed, so the spinner stays up at least that long
        ' before Complete is called.
        Await Task.Delay(2000)
        completableToaster.Complete("Success")
    End Function


    Private Sub ShowToasterWithCheckboxAndButton(sender As Object, e As RoutedEventArgs)
        ' Only this variant passes IconResourceKey, which names a resource key for the toaster's
        ' icon.
        Dim toaster = New ToasterWithCheckboxAndButtonViewModel(YourTitle, YourText,
                                                        YourCheckBoxText, _checkBoxAction,
                                                        YourButtonText, _buttonAction,
                                                        IconResourceKey)
        _toasterDisplayer.Display(toaster, Nothing)
    End Sub

End Class
End Namespace
