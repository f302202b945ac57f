Imports LorviLin.Common.Logging
Imports MsExcel = Microsoft.Office.Interop.Excel

Namespace Tools.Excel

    ''' <summary>
    ''' Hides the comments of Excel instances while their ranges are copied, so that no comment
    ''' shows in the exported picture. The display each instance had is put back on Restore, when
    ''' the setting asks for it.
    ''' </summary>
    Public Class CommentsVisibilitySwitcher
        Implements IDisposable

        Private ReadOnly _restoreVisibility As Boolean
        Private ReadOnly _savedDisplays As New Dictionary(Of MsExcel.Application, MsExcel.XlCommentDisplayMode)

        Public Sub New(restoreVisibility As Boolean)
            _restoreVisibility = restoreVisibility
        End Sub

        Public Sub Hide(applications As IEnumerable(Of MsExcel.Application))
            For Each application In applications
                Hide(application)
            Next
        End Sub

        Public Sub Hide(application As MsExcel.Application)
            Try
                If Not _savedDisplays.ContainsKey(application) Then _savedDisplays(application) = application.DisplayCommentIndicator
                application.DisplayCommentIndicator = MsExcel.XlCommentDisplayMode.xlNoIndicator
            Catch ex As Exception
                Log.Error("Could not hide the comments", ex)
            End Try
        End Sub

        Public Sub Restore(applications As IEnumerable(Of MsExcel.Application))
            For Each application In applications
                Restore(application)
            Next
        End Sub

        Public Sub Restore(application As MsExcel.Application)
            Dim saved As MsExcel.XlCommentDisplayMode
            If Not _savedDisplays.TryGetValue(application, saved) Then Return
            _savedDisplays.Remove(application)
            If Not _restoreVisibility Then Return
            Try
                application.DisplayCommentIndicator = saved
            Catch ex As Exception
                Log.Error("Could not restore the comments display", ex)
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _savedDisplays.Clear()
        End Sub
    End Class
End Namespace
