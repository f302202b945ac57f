' Runs a caller-supplied download-and-install step for a ribbon control while a spinner toaster is
' on screen, then completes the toaster with the success message.
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.UI.WPF.Toasters
Imports LorviLin.Engine.Tools.UI.WPF.Toasters.ViewModels

Namespace Tools.AutoUpdate.Helpers
    Public Class ForceUpdateToasterHelper

        Public Async Function WithInstallationToaster(downloadAndInstallAsync As Func(Of Microsoft.Office.Core.IRibbonControl, Task), control As Microsoft.Office.Core.IRibbonControl) As Task
            Dim exc As Exception
            Try
                Dim toasterDisplayer = NinjectHelpers.NinjectKernel.[Get](Of IToasterDisplayer)()
                Dim toasterViewModel As New ToasterWithSpinnerViewModel("The installation is in progress. Please wait.", "")
                Dim toaster As ICompletableToaster = Await toasterDisplayer.DisplayWithSpinner(toasterViewModel, Nothing)
                ' Complete is reached only if the install returns without throwing. Any exception
                ' from resolving the displayer, showing the toaster or installing is logged and
                ' not rethrown, so the returned task still completes normally.
                Await downloadAndInstallAsync(control)
                toaster.Complete(Messages.Instance.AutoUpdate.UpdateSuccessful)
            Catch ex As Exception
                exc = ex
                Log.[Error]("Unable to install LorviLin version", exc)
            End Try
        End Function
    End Class
End Namespace
