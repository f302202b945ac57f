Imports System.Windows.Threading
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Wpf
Imports LorviLin.ContentRepository.Tombstone
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.UI.WPF

Namespace PowerpointToolbox.Tombstone.Pane.ViewModels
    ''' <summary>
    ''' The tombstone pane: the search and filters, the tombstones found, and the message area.
    ''' </summary>
    Public Class PaneViewModel
        Inherits NotifyPropertyChangedBase

        Public ReadOnly Property MessageAreaViewModel As New TombstoneMessageAreaViewModel()
        Public ReadOnly Property ResultsViewModel As ResultsViewModel
        Public ReadOnly Property FiltersViewModel As FiltersViewModel

        Public Sub New()
            ResultsViewModel = New ResultsViewModel(Me)
            FiltersViewModel = New FiltersViewModel(Me)
        End Sub

        Public Sub HideMessages()
            MessageAreaViewModel.HideMessage()
        End Sub

        ''' <summary>
        ''' Inserts the tombstones, in the given order, in the active slide. Not awaited: a failure
        ''' is logged and shown in the message area.
        ''' </summary>
        Public Sub FireTombstonesInsertion(ids As List(Of ITombstoneID), dispatcher As Dispatcher)
            InsertTombstonesAsync(ids, dispatcher).FireAndForget()
        End Sub

        Private Async Function InsertTombstonesAsync(ids As List(Of ITombstoneID), dispatcher As Dispatcher) As Task
            HideMessages()
            Try
                Dim shapes = Await TombstoneServiceProvider.Instance.ContentProviderService.GetOrderedTombstoneShapesAsync(ids)
                Await dispatcher.InvokeAsync(Sub()
                                                 Dim slide = Engine.PowerPoint.Application.TryGetActiveSlide()
                                                 If slide Is Nothing Then Throw New InvalidOperationException("No slide is active.")
                                                 TombstoneToolBox.InsertSelectedTombstonesInSlide(shapes.Select(Function(s) s.Shape).ToList(), slide)
                                             End Sub).Task
            Catch ex As Exception
                Log.Error("Failed to insert tombstones", ex)
                MessageAreaViewModel.UpdateMessage(ex.Message, MessageType.Failure)
            End Try
        End Function
    End Class
End Namespace
