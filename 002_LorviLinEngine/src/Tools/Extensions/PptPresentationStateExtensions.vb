Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace Tools.Extensions
    ''' <summary>
    ''' Extensions for PowerPoint <see cref="Presentation"/>: saved state, autosave, windows and
    ''' agenda reminders.
    ''' </summary>
    Public Module PptPresentationStateExtensions

        ''' <summary>
        ''' Saved and stored in a file: a new presentation never saved has no path.
        ''' </summary>
        <Extension>
        Public Function ReallySaved(presentation As Presentation) As Boolean
            Return presentation.Saved = MsoTriState.msoTrue AndAlso Not String.IsNullOrEmpty(presentation.Path)
        End Function

        ''' <summary>
        ''' The autosave setting; False where this PowerPoint has none.
        ''' </summary>
        <Extension>
        Public Function SafeGetAutoSave(presentation As Presentation) As Boolean
            Try
                Return presentation.AutoSaveOn
            Catch ex As Exception
                Return False
            End Try
        End Function

        <Extension>
        Public Sub SafeSetAutoSave(presentation As Presentation, autoSaveOn As Boolean)
            Try
                presentation.AutoSaveOn = autoSaveOn
            Catch ex As Exception
                Log.Warning($"AutoSave could not be set to {autoSaveOn}: {ex.Message}")
            End Try
        End Sub

        <Extension>
        Public Function HasNonMinimizedWindow(presentation As Presentation) As Boolean
            Return presentation.Windows.Cast(Of DocumentWindow)().Any(Function(window) window.WindowState <> PpWindowState.ppWindowMinimized)
        End Function

        ''' <summary>
        ''' Deletes the agenda reminders of every content slide; nothing to do without an agenda.
        ''' </summary>
        <Extension>
        Public Sub DeleteAllAgendaReminders(presentation As Presentation)
            If Not presentation.IsAgendaSetUp() Then Return
            TocControllerProvider.GetActiveController(presentation).DeleteAllReminders()
        End Sub

        ''' <summary>
        ''' False once the presentation has been closed: reading it then fails.
        ''' </summary>
        <Extension>
        Public Function StillExists(presentation As Presentation) As Boolean
            Try
                Return presentation.FullName IsNot Nothing
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Module
End Namespace
