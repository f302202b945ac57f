Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.PowerPoint.SlideCheck.Adapters
Imports LorviLin.Common.Logging

Namespace PowerpointToolbox.SlideCheck.UI.Commands
    Partial Class FocusCommand
        Inherits ActionCommand

        ''' <summary>
        ''' Shows or hides a focuser; a shape or slide deleted meanwhile goes to the handler, which
        ''' offers to check the presentation again.
        ''' </summary>
        Public Sub New(action As Action, invalidComObjecthandler As ViewModel.IInvalidComObjectHandler)
            MyBase.New(Sub(parameter)
                           Try
                               action()
                           Catch ex As PotentiallyInvalidComObject.LorvilinInvalidComObjectException
                               Log.Info("Focus on a shape or slide that no longer exists", ex)
                               invalidComObjecthandler.HandleInvalidComObjectException(False)
                           End Try
                       End Sub, True, "Slide check focus")
        End Sub
    End Class

End Namespace
