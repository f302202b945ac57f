Imports System.Threading
Imports System.Threading.Tasks

Namespace LibraryV2.ContentSources
    ''' <summary>
    ''' A semaphore taken with a time limit and given back by disposing what the wait returns; when
    ''' the limit runs out, the exception its owner chose is thrown.
    ''' </summary>
    Public Class SemaphoreWrapper
        Private ReadOnly _semaphore As SemaphoreSlim
        Private ReadOnly _timeoutException As Func(Of Exception)

        Public Sub New(initialCount As Integer, maxCount As Integer, timeoutException As Func(Of Exception))
            _semaphore = New SemaphoreSlim(initialCount, maxCount)
            _timeoutException = timeoutException
        End Sub

        Public Async Function WaitForDisposableLockAsync(timeoutMilliseconds As Integer) As Task(Of IDisposable)
            If Not Await _semaphore.WaitAsync(timeoutMilliseconds) Then Throw _timeoutException()
            Return New Releaser(_semaphore)
        End Function

        Private NotInheritable Class Releaser
            Implements IDisposable
            Private _semaphore As SemaphoreSlim

            Public Sub New(semaphore As SemaphoreSlim)
                _semaphore = semaphore
            End Sub

            Public Sub Dispose() Implements IDisposable.Dispose
                _semaphore?.Release()
                _semaphore = Nothing
            End Sub
        End Class
    End Class
End Namespace
