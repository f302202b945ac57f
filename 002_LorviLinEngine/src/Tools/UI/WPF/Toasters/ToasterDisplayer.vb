Imports System.ComponentModel
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeWindow
Imports LorviLin.Engine.Tools.UI.WPF.Toasters.ViewModels
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace Tools.UI.WPF.Toasters
    ''' <summary>
    ''' Shows a toaster as a small window in the bottom right corner of the Office window (of the
    ''' main window when none is given), without taking the focus. The window closes when its view
    ''' model is hidden or when it is clicked.
    ''' </summary>
    Public Class ToasterDisplayer
        Implements IToasterDisplayer

        Private Const Margin As Double = 16

        Public Sub Display(toasterViewModel As ToasterViewModel, Optional window As IOfficeWindow = Nothing) Implements IToasterDisplayer.Display
            Dim toaster = CreateWindow(toasterViewModel)
            Dim bounds = WindowPosition.GetRectangle(New ManagedWindow(If(window?.HWND, New IntPtr(Engine.Instance.GetMainWindowHandle()))))
            AddHandler toaster.Loaded, Sub()
                                           toaster.Left = bounds.Right - toaster.ActualWidth - Margin
                                           toaster.Top = bounds.Bottom - toaster.ActualHeight - Margin
                                       End Sub
            toaster.Show()
        End Sub

        Public Function DisplayWithSpinner(toasterWithSpinnerViewModel As ToasterWithSpinnerViewModel, Optional window As IOfficeWindow = Nothing) As Task(Of ICompletableToaster) Implements IToasterDisplayer.DisplayWithSpinner
            Display(toasterWithSpinnerViewModel, window)
            Return Task.FromResult(Of ICompletableToaster)(toasterWithSpinnerViewModel)
        End Function

        Private Shared Function CreateWindow(toasterViewModel As ToasterViewModel) As Window
            Dim text As New TextBlock With {.TextWrapping = TextWrapping.Wrap, .MaxWidth = 320, .Margin = New Thickness(12)}
            text.SetBinding(TextBlock.TextProperty, New Binding(NameOf(ToasterViewModel.Text)))
            Dim toaster As New Window With {
                .DataContext = toasterViewModel,
                .Title = toasterViewModel.Title,
                .Content = text,
                .SizeToContent = SizeToContent.WidthAndHeight,
                .WindowStyle = WindowStyle.ToolWindow,
                .ResizeMode = ResizeMode.NoResize,
                .ShowInTaskbar = False,
                .ShowActivated = False,
                .Topmost = True
            }
            AddHandler toaster.MouseLeftButtonUp, Sub() toasterViewModel.CloseCommand.Execute(Nothing)
            AddHandler toasterViewModel.PropertyChanged,
                Sub(sender As Object, e As PropertyChangedEventArgs)
                    If e.PropertyName = NameOf(ToasterViewModel.Visibility) AndAlso Not toasterViewModel.Visibility Then toaster.Close()
                End Sub
            Return toaster
        End Function
    End Class
End Namespace
