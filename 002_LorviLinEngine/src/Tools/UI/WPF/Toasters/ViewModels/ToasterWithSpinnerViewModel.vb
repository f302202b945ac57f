' Toast that starts with a spinner and a fade-in only. Complete then shows the given message,
' hides the spinner and sets the fade-in-then-out flag, while RunFadeInOnly stays True.
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Language

Namespace Tools.UI.WPF.Toasters.ViewModels
    Public Class ToasterWithSpinnerViewModel
        Inherits ToasterViewModel
        Implements ICompletableToaster

        Private _loadingSpinnerVisible As Boolean
        Public Property LoadingSpinnerVisible As Boolean
            Get
                Return _loadingSpinnerVisible
            End Get
            Set
                _loadingSpinnerVisible = Value
                NotifyPropertyChanged("LoadingSpinnerVisible")
            End Set
        End Property

        ''' <summary>
        ''' The base constructor first sets RunFadeInOnly to False and this one then sets it to
        ''' True, raising two notifications.
        ''' </summary>
        Public Sub New(text As String, Optional title As String = "")
            MyBase.New(text, title)
            LoadingSpinnerVisible = True
            RunFadeInOnly = True
        End Sub

        Public Sub Complete(completedMessage As String) Implements ICompletableToaster.Complete
            Text = completedMessage
            LoadingSpinnerVisible = False
            RunFadeInThenOut = True
        End Sub
    End Class
End Namespace
