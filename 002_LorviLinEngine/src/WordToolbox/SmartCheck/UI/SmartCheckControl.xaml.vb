' Hosts the Smart Check WPF user control and sets a SmartCheckController as its data context. The
' controller is either built from a document content provider or passed in ready-made. Both
' constructors switch the thread's UI culture to the LangManager culture while InitializeComponent
' loads the XAML, then restore the caller's culture. Any failure is logged as fatal and rethrown
' wrapped in a generic exception.
Imports System.ComponentModel
Imports System.Threading
Imports LorviLin.Common.Language


Namespace WordToolbox.SmartCheck.UI
Public Class SmartCheckControl
    Implements INotifyPropertyChanged

    Public Sub New(doc As IContentProvider)
        MyBase.New()
        Try
            Dim culture = Thread.CurrentThread.CurrentUICulture
            Thread.CurrentThread.CurrentUICulture = LangManager.LorviLinUICulture
            InitializeComponent()

            ' A new controller is created for each control here, unlike the other constructor,
            ' which can share an existing one.
            DataContext = New SmartCheckController(doc)

            Thread.CurrentThread.CurrentUICulture = culture
        Catch ex As Exception
            LorviLin.Common.Logging.Log.Fatal($"{NameOf(SmartCheckControl)} New IContentProvider", ex)
            Throw New Exception("Failed to initialize the form.", ex)
        End Try
    End Sub

    Public Sub New(controller As SmartCheckController)
        MyBase.New()
        Try
            Dim culture = Thread.CurrentThread.CurrentUICulture
            Thread.CurrentThread.CurrentUICulture = LangManager.LorviLinUICulture
            InitializeComponent()

            DataContext = controller

            Thread.CurrentThread.CurrentUICulture = culture
        Catch ex As Exception
            LorviLin.Common.Logging.Log.Fatal($"{NameOf(SmartCheckControl)} New SmartCheckController", ex)
            Throw New Exception("Failed to initialize the form.", ex)
        End Try
    End Sub


    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

End Class
End Namespace
