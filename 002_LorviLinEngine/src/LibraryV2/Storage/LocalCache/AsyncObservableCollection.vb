Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Threading

Namespace LibraryV2.Storage.LocalCache
    ''' <summary>
    ''' An observable collection that may be changed from a background task (synchronization):
    ''' its change events are raised on the thread that created it.
    ''' </summary>
    Public Class AsyncObservableCollection(Of T)
        Inherits ObservableCollection(Of T)

        Private ReadOnly _context As SynchronizationContext = SynchronizationContext.Current

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable(Of T))
            MyBase.New(items)
        End Sub

        Protected Overrides Sub OnCollectionChanged(e As NotifyCollectionChangedEventArgs)
            If _context Is Nothing OrElse SynchronizationContext.Current Is _context Then
                MyBase.OnCollectionChanged(e)
            Else
                _context.Send(Sub() MyBase.OnCollectionChanged(e), Nothing)
            End If
        End Sub

        Protected Overrides Sub OnPropertyChanged(e As ComponentModel.PropertyChangedEventArgs)
            If _context Is Nothing OrElse SynchronizationContext.Current Is _context Then
                MyBase.OnPropertyChanged(e)
            Else
                _context.Send(Sub() MyBase.OnPropertyChanged(e), Nothing)
            End If
        End Sub
    End Class
End Namespace
