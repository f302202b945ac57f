' Holds the detail page for one warning category. It flattens the warning groups into running
' solved and pending totals, and offers an optional command that applies every default fix at
' once. The constructor registers UpdateCounts on each warning and sub-warning, so every fix
' raises change notifications for both totals. The totals are sums that are recomputed on each
' read.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Common.Wpf

Namespace PowerpointToolbox.SlideCheck.UI.ViewModel
    Friend Class DetailViewModel
        Inherits NotifyPropertyChangedBase

        Public ReadOnly Property BackCommand As ICommand
        Public ReadOnly Property FixAllCommand As ICommand

        Public ReadOnly Property FixAllTooltip As String
            Get
                ' Returns Nothing whenever the constructor decided not to create a fix-all
                ' command. The tooltip therefore appears only alongside the command.
                Return If(
                    FixAllCommand IsNot Nothing,
                    $"{Messages.PowerPoint.SlideCheck.FixAllWarningsOfType} {Title.ToLower()}",
                    Nothing
                )
            End Get
        End Property

        ''' <summary>
        ''' Keeps only groups whose FixAll is not Nothing, which in WarningGroupBaseViewModel means
        ''' the group's first warning has a default fixer, and then flattens their warnings into one
        ''' sequence.
        ''' </summary>
        Private ReadOnly Property FixableWarnings As IEnumerable(Of WarningViewModel)
            Get
                Return WarningGroups.
                    Where(Function(group As IWarningGroupViewModel) group.FixAll IsNot Nothing).
                    SelectMany(Function(group As IWarningGroupViewModel) group.Warnings)
            End Get
        End Property

        Public ReadOnly Property Title As String
        Public ReadOnly Property WarningGroups As List(Of IWarningGroupViewModel)
        Public ReadOnly Property CheckPresentationCommand As ICommand
        Public ReadOnly Property SolvedWarningsCount As Integer
            Get
                Return WarningGroups.Sum(Function(ByVal grp As IWarningGroupViewModel) grp.SolvedCount)
            End Get
        End Property

        Public ReadOnly Property PendingWarningsCount As Integer
            Get
                Return WarningGroups.Sum(Function(ByVal grp As IWarningGroupViewModel) grp.PendingCount)
            End Get
        End Property

        Public Sub New(titleValue As String, backCommandValue As ICommand, warningGroupList As IEnumerable(Of IWarningGroupViewModel), displayFixAll As Boolean, checkPresentationCommandValue As ICommand)
            Me._Title = titleValue
            Me._BackCommand = backCommandValue
            ' WarningGroups must be assigned before CreateFixAllCommand runs, because
            ' FixableWarnings reads it.
            Me._WarningGroups = warningGroupList.ToList()
            Me._CheckPresentationCommand = checkPresentationCommandValue
            SetOnFixHandlers(warningGroupList.ToList())
            _FixAllCommand = CreateFixAllCommand(displayFixAll)
        End Sub

        Private Sub SetOnFixHandlers(warningGroupList As List(Of IWarningGroupViewModel))
            Dim warnings = warningGroupList.SelectMany(Function(group) group.Warnings).ToList()

            ' Each fix notifies this page. Without this subscription, the totals shown would stay
            ' at their initial values.
            warnings.ForEach(Sub(warning) warning.OnFix(AddressOf UpdateCounts))

            ' Grouped warnings contain their own sub-warnings, and those fire their own fix
            ' events, so they are subscribed separately.
            Dim subWarnings = warnings.OfType(Of GroupedWarningViewModel).SelectMany(Function(w) w.SubWarnings).ToList()
            subWarnings.ForEach(Sub(subWarning) subWarning.OnFix(AddressOf UpdateCounts))
        End Sub

        Private Function CreateFixAllCommand(displayFixAll As Boolean) As ICommand
            If displayFixAll AndAlso FixableWarnings.Any() Then
                ' The list of fixes is fixed at construction time and contains only the warnings
                ' that were still unfixed then. For example, three fixable warnings with one
                ' already fixed produce a command holding two default fixes.
                Dim defaultFixs As List(Of Commands.FixCommand) = FixableWarnings.Where(Function(w) Not w.IsFixed).Select(Function(warning) warning.DefaultFix).ToList()
                Return New Commands.MultipleFixCommand(defaultFixs)
            Else
                Return Nothing
            End If
        End Function

        Private Sub UpdateCounts()
            NotifyPropertyChanged("PendingWarningsCount")
            NotifyPropertyChanged("SolvedWarningsCount")
        End Sub
    End Class

End Namespace
