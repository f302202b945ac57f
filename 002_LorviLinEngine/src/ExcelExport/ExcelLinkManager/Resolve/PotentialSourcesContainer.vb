' Holds a bindable list of candidate source view models, refilled on demand from a factory that
' runs on a background thread. A refresh swaps the whole list: it detaches handlers from the old
' items, attaches them to the new ones, then notifies the dependent properties. Item changes keep
' at most one item selected and start a refresh when an item becomes invalid. Every item property
' change raises SelectionChanged. A busy flag stops refreshes from overlapping.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Input

Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.ImportExcel.UpdateAll
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Common.Extensions

Namespace ExcelExport.ExcelLinkManager.Resolve

    Public Class PotentialSourcesContainer

        Inherits NotifyPropertyChangedBase

        Public Event SelectionChanged()

        ''' <summary>
        ''' The factory is invoked through Task.Run, so it executes on a thread-pool thread rather
        ''' than on the caller's thread.
        ''' </summary>
        Public Sub New(getPotentialSourceViewModels As Func(Of List(Of PotentialSourceViewModel)))
            _getPotentialSourceViewModels = getPotentialSourceViewModels
        End Sub


        Private ReadOnly _getPotentialSourceViewModels As Func(Of List(Of PotentialSourceViewModel))

        Public ReadOnly Property PotentialSources As New ObservableCollection(Of PotentialSourceViewModel)

        Public ReadOnly Property HasPotentialSources As Boolean
            Get
                Return PotentialSources.Any()
            End Get
        End Property

        ''' <summary>
        ''' With items present, the count chooses between the singular and plural messages and is
        ''' also passed as an argument; with no items, a fixed message is returned.
        ''' </summary>
        Public ReadOnly Property PotentialSourcesAmongOpenWorkbooks As String
            Get
                If PotentialSources.Any() Then
                    Return Messages.Pluralize(PotentialSources.Count, ExcelCommonMessages.ExcelLinkManager.PotentialSourceAmongOpenWorkbooks,
                                              ExcelCommonMessages.ExcelLinkManager.NbPotentialSourcesAmongOpenWorkbooks, PotentialSources.Count)
                Else
                    Return ExcelCommonMessages.ExcelLinkManager.PotentialSourcesAmongOpenWorkbooks

                End If
            End Get
        End Property


        Private _isRefreshingPotentialSources As Boolean
        Public Property IsRefreshingPotentialSources As Boolean
            Get
                Return _isRefreshingPotentialSources
            End Get
            Set
                ' Returning early on an unchanged value avoids raising redundant change
                ' notifications.
                If _isRefreshingPotentialSources = Value Then Return
                _isRefreshingPotentialSources = Value
                NotifyPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' The command starts a refresh without awaiting it; while a refresh is already running,
        ''' the call returns at once.
        ''' </summary>
        Public ReadOnly Property RefreshCommand As ICommand = New ActionCommand(
            Sub()
                RefreshPotentialSourcesAsync().FireAndForget()
            End Sub, True, "Refresh potential sources")

        Private Sub OnPotentialSourcePropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            Dim changedPotentialSourceViewModel = DirectCast(sender, PotentialSourceViewModel)
            Select Case e.PropertyName
                Case NameOf(PotentialSourceViewModel.Selected)
                    ' Selecting one item clears Selected on every other item, so at most one
                    ' source stays selected.
                    If changedPotentialSourceViewModel.Selected Then
                        PotentialSources.Where(Function(potentialSourceViewModel) potentialSourceViewModel IsNot changedPotentialSourceViewModel).ForEach(Sub(potentialSourceViewModel) potentialSourceViewModel.Selected = False)
                    End If
                Case NameOf(PotentialSourceViewModel.IsValid)
                    ' A refresh requested while another is running is dropped by the busy-flag
                    ' guard, not queued.
                    If Not changedPotentialSourceViewModel.IsValid Then
                        ' if a potential source viewmodel is not valid anymore 
                        ' we refresh the list of potential sources
                        Call RefreshPotentialSourcesAsync().FireAndForget()
                    End If
            End Select

            ' Raised after any item property change, including property names not handled above.
            RaiseEvent SelectionChanged()
        End Sub

        Private Sub ClearOldPotentialSourcesSafely()
            ' Handlers are removed before clearing so that discarded view models no longer call
            ' back into this container.
            PotentialSources.ForEach(Sub(potentialSourceViewModel) RemoveHandler potentialSourceViewModel.PropertyChanged, AddressOf OnPotentialSourcePropertyChanged)
            PotentialSources.Clear()
            NotifyPropertyChanged(NameOf(HasPotentialSources))
        End Sub

        Public Async Function RefreshPotentialSourcesAsync() As Task
            ' A second call during a refresh returns immediately without waiting for the running
            ' one.
            If IsRefreshingPotentialSources Then Return

            IsRefreshingPotentialSources = True
            Try
                ' After the Await, execution resumes on the captured context, so the collection is
                ' changed there rather than on the worker thread.
                Dim newPotentialSources = Await Task.Run(Function() _getPotentialSourceViewModels.Invoke())
                ' The old items are cleared only after the new list has been obtained, so a
                ' failing factory leaves the current list untouched.
                Call ClearOldPotentialSourcesSafely()
                Call PotentialSources.AddRange(newPotentialSources)

                ' BEWARE !! Good practice here => always create new instance of the delegate
                ' The AddHandler statement specifies a new delegate instance for a specified instance of a type that raises the specified event.
                ' If the delegate is specified using AddressOf, a new instance of the delegate is created.
                ' Remarks at : https://msdn.microsoft.com/en-us/library/h3as8b4e.aspx
                PotentialSources.ForEach(Sub(potentialSourceViewModel) AddHandler potentialSourceViewModel.PropertyChanged, AddressOf OnPotentialSourcePropertyChanged)

                NotifyPropertiesChanged(NameOf(HasPotentialSources), NameOf(PotentialSourcesAmongOpenWorkbooks))
            Catch ex As Exception
                ' The exception is reported and then rethrown, so awaiting callers still see the
                ' failure.
                Engine.Instance.HandleException(ex, "ELM Excel imports refresh", True)
                Throw
            Finally
                ' The flag is reset even after a failure, so later refreshes are not blocked.
                IsRefreshingPotentialSources = False
            End Try
        End Function

    End Class

End Namespace
