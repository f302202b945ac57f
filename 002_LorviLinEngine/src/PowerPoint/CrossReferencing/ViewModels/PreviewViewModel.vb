' Feeds the preview: the text left and right of the insertion point, and the text of the reference
' to insert. The two contexts are rebuilt from the context provider on every read. They change
' only when Refresh announces them. ReferenceText is also announced whenever the cross-reference
' provider raises CrossReferenceChanged.
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Preview

Namespace PowerPoint.CrossReferencing.ViewModels
Public Class PreviewViewModel
    Inherits NotifyPropertyChangedBase

    Private ReadOnly _contextProvider As IContextProvider
    Private ReadOnly _crossReferenceProvider As ICrossReferenceProvider

    Public ReadOnly Property LeftContext As ContextViewModel
        Get
            ' Each read asks the provider again and wraps the result, so repeated reads give
            ' different objects.
            Return New ContextViewModel(_contextProvider.GetContext(ContextSide.Left))
        End Get
    End Property

    Public ReadOnly Property RightContext As ContextViewModel
        Get
            Return New ContextViewModel(_contextProvider.GetContext(ContextSide.Right))
        End Get
    End Property

    Public ReadOnly Property ReferenceText As String
        Get
            ' Reads the provider's current reference each time, so a notification is enough to
            ' update the display.
            Return _crossReferenceProvider.InsertableCrossReference.Text
        End Get
    End Property

#Region "Init"

    Public Sub New(contextProvider As IContextProvider, crossReferenceProvider As ICrossReferenceProvider)
        _contextProvider = contextProvider
        _crossReferenceProvider = crossReferenceProvider

        ' Only the reference text follows provider changes. The contexts wait for Refresh.
        AddHandler _crossReferenceProvider.CrossReferenceChanged, AddressOf UpdateReferenceText
    End Sub

#End Region

    Private Sub UpdateReferenceText()
        NotifyPropertyChanged("ReferenceText")
    End Sub

    Public Sub Refresh()
        NotifyPropertyChanged("LeftContext")
        NotifyPropertyChanged("RightContext")
        NotifyPropertyChanged("ReferenceText")
    End Sub

End Class
End Namespace
