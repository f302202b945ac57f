' Contract for showing toasters. Display takes a view model, and DisplayWithSpinner returns a task
' that yields an ICompletableToaster. Both accept an Office window that defaults to Nothing.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Threading.Tasks
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeWindow
Imports LorviLin.Engine.Tools.UI.WPF.Toasters.ViewModels

Namespace Tools.UI.WPF.Toasters
Public Interface IToasterDisplayer

  Sub Display(toasterViewModel As ToasterViewModel, Optional window As IOfficeWindow = Nothing)

  Function DisplayWithSpinner(toasterWithSpinnerViewModel As ToasterWithSpinnerViewModel, Optional window As IOfficeWindow = Nothing) As Task(Of ICompletableToaster)

End Interface
End Namespace
