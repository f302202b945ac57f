' Wraps one slide-check fixer as a WPF command that runs the fix, records a stat, and notifies
' registered OnFix callbacks after every attempt. A preview is shown only when the fix came from a
' single user click, not from a batch.
Imports System.Windows.Input
Imports LorviLin.Engine.PowerPoint.SlideCheck.Adapters.PotentiallyInvalidComObject
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Fixers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.UI.ViewModel
Imports LorviLin.Stats.Tracking

Namespace PowerpointToolbox.SlideCheck.UI.Commands
    Public Class FixCommand
        Implements ICommand


        Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

        ''' <summary>
        ''' Set only when the fixer returns without throwing; nothing here resets it.
        ''' </summary>
        Public HasBeenApplied As Boolean = False
        Private ReadOnly _fixer As IFixer
        Private ReadOnly _invalidComObjecthandler As IInvalidComObjectHandler
        Private ReadOnly _onFixActions As New List(Of Action)
        Private ReadOnly _displayPreviewAction As Action

        Public Sub New(ByVal fixer As IFixer, ByVal invalidComObjecthandler As IInvalidComObjectHandler, ByVal displayPreviewAction As Action)
            _fixer = fixer
            _invalidComObjecthandler = invalidComObjecthandler
            _displayPreviewAction = displayPreviewAction
        End Sub

        Public Sub Execute(userClickedOnSingleFix As Object) Implements ICommand.Execute
            ' The parameter is converted with CBool, so it must be Boolean-convertible.
            Engine.PowerPoint.InvokeWithEngine(Sub() [Fix](CBool(userClickedOnSingleFix)), Nothing, Nothing, "Fix Command Execute", Nothing)
        End Sub

        Public Sub [Fix](ByVal userClickedOnSingleFix As Boolean)
            Try
                _fixer.Fix()
                StatsTracker.TrackSingleAction(LorviLinActions.PPTFixWarning)
                HasBeenApplied = True
            Catch ex As LorvilinInvalidComObjectException
                ' Other exception types skip this handler, still run the callbacks in Finally,
                ' then propagate past the preview.
                _invalidComObjecthandler.HandleInvalidComObjectException(userClickedOnSingleFix)
            Finally
                _onFixActions.ForEach(Sub(action) action.Invoke())
            End Try

            ' Batches pass False, so they show no preview per fix.
            If (userClickedOnSingleFix) Then
                _displayPreviewAction.Invoke()
            End If
        End Sub

        Public Sub OnFix(action As Action)
            _onFixActions.Add(action)
        End Sub

        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return True
        End Function
    End Class
End Namespace
