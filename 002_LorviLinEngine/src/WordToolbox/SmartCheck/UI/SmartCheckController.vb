Imports System.Collections.ObjectModel
Imports LorviLin.Engine.WordToolbox.SmartCheck.Warnings

Namespace WordToolbox.SmartCheck.UI
    ''' <summary>
    ''' Data context of SmartCheckControl. It runs the checkers that Options switches on over the
    ''' document's ranges and shows what they find as one CategoryViewModel a category (Children);
    ''' the Word engine starts it (TryToComputeWarningsStart, TryToFixAll).
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, Feature:="default")>
    Public Class SmartCheckController
        Private ReadOnly _doc As IContentProvider

        Public Sub New(doc As IContentProvider)
            _doc = doc
            SettingsViewModel = New SettingsViewModel(Me)
        End Sub

        Public ReadOnly Property SettingsViewModel As SettingsViewModel

        ''' <summary>
        ''' The category nodes, bound by the tree of SmartCheckControl.
        ''' </summary>
        Public ReadOnly Property Children As New ObservableCollection(Of TreeViewItemViewModel)

        Public ReadOnly Property Categories As IEnumerable(Of CategoryViewModel)
            Get
                Return Children.OfType(Of CategoryViewModel)
            End Get
        End Property

        ''' <summary>
        ''' Replaces the tree with the warnings found, grouped by category in the order the
        ''' checkers run.
        ''' </summary>
        Friend Sub ComputeWarnings()
            Children.Clear()
            For Each group In FindWarnings().OfType(Of TextWarningBase).GroupBy(Function(w) w.Category)
                Dim category As New CategoryViewModel(Me, group.Key, group.First().Description)
                For Each warning In group
                    category.Children.Add(warning.CreateViewModel(category))
                Next
                Children.Add(category)
            Next
            SettingsViewModel.OnPropertyChanged(NameOf(SettingsViewModel.IsFixButtonEnabled))
        End Sub

        ''' <summary>
        ''' Runs every enabled checker on every range of the document.
        ''' </summary>
        Friend Function FindWarnings() As List(Of IWarning)
            Dim found As New List(Of IWarning)
            _doc.PrepareDocForComputations()
            Try
                Dim ranges = _doc.GetAllRanges()
                For Each checker In Options.GetCheckList()
                    For Each rng In ranges
                        found.AddRange(checker.Parse(rng))
                    Next
                Next
            Finally
                _doc.RestoreDocAfterComputations()
            End Try
            Return found
        End Function

        ''' <summary>
        ''' Fixes every fixable warning of every category.
        ''' </summary>
        Friend Sub FixAll()
            For Each category In Categories.ToList()
                category.Fix(Nothing)
            Next
        End Sub
    End Class
End Namespace
