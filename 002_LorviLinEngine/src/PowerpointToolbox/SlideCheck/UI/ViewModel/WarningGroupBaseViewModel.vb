' Shared base for an accordion group of warnings. It computes solved and pending counts, decides
' whether a fix-all command and its tooltip apply, and marks the group's last warning. The
' constructor subscribes UpdateCounts to every warning and grouped sub-warning, so any fix
' refreshes the counts and the fix-all state. The warning list must not be empty, because First
' and Last are called on it.
Imports System.Collections.Generic
Imports System.Linq
Imports LorviLin.Common.Language

Namespace PowerpointToolbox.SlideCheck.UI.ViewModel
    Friend MustInherit Class WarningGroupBaseViewModel
        Inherits AccordeonExpanderViewModel
        Implements IWarningGroupViewModel

        ''' <summary>
        ''' Recomputed on every read, so raising "FixAll" in UpdateCounts yields a new command that
        ''' leaves out warnings fixed since the last read. Whether a fix-all exists depends only on
        ''' the first warning.
        ''' </summary>
        Public ReadOnly Property FixAll As Commands.MultipleFixCommand Implements IWarningGroupViewModel.FixAll
            Get
                If Warnings.First().HasDefaultFixer Then
                    Dim defaultFixs As List(Of Commands.FixCommand) = Warnings.Where(Function(warning) Not warning.IsFixed).Select(Function(warning) warning.DefaultFix).ToList()
                    Return New Commands.MultipleFixCommand(defaultFixs)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property Warnings As List(Of WarningViewModel) Implements IWarningGroupViewModel.Warnings
        Public ReadOnly Property SolvedCount As Integer Implements IWarningGroupViewModel.SolvedCount
            Get
                ' Warnings without fixers never count as solved, yet PendingCount still counts
                ' them while they are unfixed. For example, one fixed warning with fixers, one
                ' unfixed warning and one warning without fixers give Solved 1 and Pending 2.
                Return Warnings.Where(Function(w) w.HasFixers AndAlso w.IsFixed).Count()
            End Get
        End Property

        Public ReadOnly Property PendingCount As Integer Implements IWarningGroupViewModel.PendingCount
            Get
                Return Warnings.Where(Function(w) Not w.IsFixed).Count()
            End Get
        End Property

        Private Sub UpdateCounts()
            NotifyPropertyChanged("SolvedCount")
            NotifyPropertyChanged("PendingCount")
            NotifyPropertyChanged("IsFixAllVisible")
            NotifyPropertyChanged("FixAll")
        End Sub

        Public Sub New(warningList As List(Of WarningViewModel), allWarningGroups As IEnumerable(Of WarningGroupBaseViewModel))
            MyBase.New(allWarningGroups)
            Me._Warnings = warningList
            ' Clears the flag on every warning first, so a warning reused from another list is not
            ' left marked as last.
            Me.Warnings.ForEach(Sub(w) w.IsLastWarning = False)
            Me.Warnings.Last().IsLastWarning = True
            warningList.ForEach(Sub(warning) warning.OnFix(AddressOf UpdateCounts))
            Dim subWarnings = warningList.OfType(Of GroupedWarningViewModel).SelectMany(Function(w) w.SubWarnings).ToList()
            subWarnings.ForEach(Sub(subWarning) subWarning.OnFix(AddressOf UpdateCounts))
            ' Raises the notifications once so bindings read the initial counts.
            UpdateCounts()
        End Sub

        Public ReadOnly Property IsFixAllVisible As Boolean
            Get
                Return Warnings.Any(Function(warning) warning.HasDefaultFixer AndAlso Not warning.IsFixed)
            End Get
        End Property

        Public ReadOnly Property FixAllToolTip As String
            Get
                ' Uses the plain fix-all wording when the first warning has exactly one fixer, and
                ' otherwise says the default solution is used.
                Return If(Warnings.First().Fixers.Count = 1,
                    Messages.PowerPoint.SlideCheck.FixAll,
                    Messages.PowerPoint.SlideCheck.FixAllUsingDefaultSolution)
            End Get
        End Property

    End Class

End Namespace
