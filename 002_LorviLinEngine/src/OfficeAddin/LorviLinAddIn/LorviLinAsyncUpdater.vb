Imports System.Threading.Tasks
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.OfficeAddin.ApplicationSpecificUpdater

Namespace OfficeAddin.LorviLinAddIn
    ''' <summary>
    ''' Runs the add-in's updates after start-up without holding Office: the update specific to the
    ''' host application, then the ribbon's enabling. A failure is logged, never thrown to Office.
    ''' </summary>
    Public Class LorviLinAsyncUpdater
        Private ReadOnly _ribbonUpdater As IRibbonUpdater
        Private ReadOnly _applicationSpecificUpdater As IApplicationSpecificUpdater

        Public Sub New(ribbonUpdater As IRibbonUpdater, applicationSpecificUpdater As IApplicationSpecificUpdater)
            _ribbonUpdater = ribbonUpdater
            _applicationSpecificUpdater = applicationSpecificUpdater
        End Sub

        ''' <summary>Updates on the calling thread (Office objects belong to it).</summary>
        Public Sub Update(Optional forceDisable As Boolean = False)
            Try
                _applicationSpecificUpdater?.Execute()
                _ribbonUpdater?.TryUpdateEnabling(forceDisable)
            Catch ex As Exception
                Log.Error("LorviLinAsyncUpdater: update failed", ex)
            End Try
        End Sub

        ''' <summary>Yields first, so the caller (Office's start-up) finishes before the update runs.</summary>
        Public Async Function UpdateAsync(Optional forceDisable As Boolean = False) As Task
            Await Task.Yield()
            Update(forceDisable)
        End Function
    End Class
End Namespace
