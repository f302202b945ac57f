' Runs a list of result-producing functions on a BackgroundWorker and collects their results in a
' List(Of TResult) stored as the DoWork result. The functions run either one after another or
' through Parallel.For. Callers first pass the functions and optional descriptions to
' SetActionsTodo, choose the mode with SetIsParallel, then call RunWorkerAsync. While the jobs
' run, worker_DoWork updates three ValueMonitor instances: the current job description, the
' percentage done and the estimated time left. A change in the percentage monitor is forwarded to
' the worker's ReportProgress, so progress events fire only when the whole-number percentage
' actually changes.
Imports System.ComponentModel
Imports System.Threading
Imports System.Threading.Tasks

Namespace WordToolbox.SmartCheck
''' <summary>
''' A wrapper to use background worker
''' </summary>
Public Class BackgroundWorkerWrapper(Of TResult)
    ''' <summary>
    ''' List of actions to do
    ''' </summary>
    Private _toDo As IEnumerable(Of Func(Of TResult))
    ''' <summary>
    ''' Descriptions are matched to jobs by position; a job with no description at its index leaves
    ''' JobInfo showing the previous text.
    ''' </summary>
    Private _descriptions As IEnumerable(Of String)
    ''' <summary>
    ''' Time the job started
    ''' </summary>
    Private _startTime As DateTime

    ''' <summary>
    ''' False by default, so jobs run sequentially unless SetIsParallel(True) is called before
    ''' RunWorkerAsync.
    ''' </summary>
    Private _isParallel As Boolean = False
    ''' <summary>
    ''' Sets the actions to do
    ''' </summary>
    Public Sub SetActionsTodo(toDoActions As IEnumerable(Of Func(Of TResult)), Optional toDoDescriptions As IEnumerable(Of String) = Nothing)
        ' Only the references are kept; the sequences are first enumerated when DoWork runs.
        _toDo = toDoActions
        _descriptions = toDoDescriptions
    End Sub

    ''' <summary>
    ''' The BackgroundWorker
    ''' </summary>
    Public ReadOnly Property Worker As BackgroundWorker
    Public Sub SetIsParallel(value As Boolean)
        _isParallel = value
    End Sub
    Private ReadOnly _percentageProgress As ValueMonitor(Of Integer)
    Private ReadOnly _timeLeft As ValueMonitor(Of TimeSpan)
    Private ReadOnly _jobInfo As ValueMonitor(Of String)
    Public ReadOnly Property JobInfo As IValueMonitor(Of String)
        Get
            Return _jobInfo
        End Get
    End Property
    Public Sub New()
        _percentageProgress = New ValueMonitor(Of Integer)(0)
        ' Time left starts at TimeSpan.MaxValue until the first finished job gives a measured
        ' rate.
        _timeLeft = New ValueMonitor(Of TimeSpan)(TimeSpan.MaxValue)
        _jobInfo = New ValueMonitor(Of String)("")

        Dim newWorker = New BackgroundWorker With {
            .WorkerReportsProgress = True,
            .WorkerSupportsCancellation = True
        }


        Me.Worker = newWorker

        ' The monitor raises ValueChanged only for a different value, so ReportProgress is called
        ' once per new whole percentage.
        AddHandler _percentageProgress.ValueChanged, AddressOf percentageProgress_ValueChanged

        ' _worker is the backing field of the Worker auto-property set just above.
        AddHandler Me._worker.DoWork, AddressOf worker_DoWork
    End Sub

    ReadOnly Property IsBusy As Boolean
        Get
            Return _worker.IsBusy
        End Get
    End Property

    Sub RunWorkerAsync()
        _worker.RunWorkerAsync()
    End Sub
  
    Private Sub percentageProgress_ValueChanged(oldValue As Integer, newValue As Integer)
        _worker.ReportProgress(newValue)
    End Sub

    Private Sub worker_DoWork(sender As Object, e As DoWorkEventArgs)
        If _toDo Is Nothing Then Throw New InvalidOperationException("You must provide actions to execute")
        ' Count() enumerates the sequence once here; the parallel branch enumerates it again
        ' through ElementAt for each job.
        Dim countJobs = _toDo.Count()
        _startTime = DateTime.Now
        Dim countDoneJobs As Integer = 0
        ' The list is held in an Object-typed property, so the later Add calls on e.Result are
        ' late-bound.
        e.Result = New List(Of TResult)
        If Not _isParallel Then
            Dim index = -1
            For Each toDoJob In (From v In _toDo)

                index += 1
                If (_descriptions IsNot Nothing) AndAlso (index < _descriptions.Count()) Then
                    _jobInfo.Value = _descriptions(index)
                End If
                e.Result.add(toDoJob())
                countDoneJobs += 1
                ' Cancellation is checked only after a job completes, so the current job always
                ' finishes and its result stays in the partial list.
                If _worker.CancellationPending Then
                    Return
                End If

                ' VB's / divides as Double and the assignment rounds to Integer: 1 of 3 jobs gives
                ' 33.33, stored as 33, and 2 of 3 gives 66.67, stored as 67.
                _percentageProgress.Value = (countDoneJobs / countJobs) * 100

                Dim elapsedTime = (DateTime.Now - _startTime).TotalMilliseconds

                Dim meanTimeForTask As Double = elapsedTime / countDoneJobs
                Dim theRemaining = countJobs - countDoneJobs

                ' Assumes each remaining job takes the mean time so far: 3000 ms elapsed after 2
                ' of 5 jobs gives 1500 ms each, times 3 jobs left, which is 4500 ms.
                Dim remainingTimeMS = theRemaining * meanTimeForTask
                'simple method to compute remaining time
                _timeLeft.Value = TimeSpan.FromMilliseconds(remainingTimeMS)
            Next
        Else
            ' Pre-filling with Nothing lets each parallel job write its result at its own index,
            ' so the results keep the order of _toDo whatever order the jobs finish in.
            For i = 1 To countJobs
                CType(e.Result, List(Of TResult)).Add(Nothing)
            Next
            Parallel.For(0, countJobs,
                         Sub(index, loopstate)
                             If (_descriptions IsNot Nothing) AndAlso (index >= 0) AndAlso (index < _descriptions.Count()) Then
                                 _jobInfo.Value = _descriptions(index)
                             End If
                             CType(e.Result, List(Of TResult))(index) = _toDo.ElementAt(index)()
                             If _worker.CancellationPending Then
                                 ' Stop prevents new iterations from starting but lets those
                                 ' already running finish.
                                 loopstate.Stop()
                             End If
                             ' Interlocked increments the shared counter from several threads
                             ' without losing counts.
                             Interlocked.Increment(countDoneJobs)

                             _percentageProgress.Value = (countDoneJobs / countJobs) * 100

                             Dim elapsedTime = (DateTime.Now - _startTime).TotalMilliseconds

                             Dim meanTimeForTask As Double = elapsedTime / countDoneJobs
                             Dim theRemaining = countJobs - countDoneJobs

                             Dim remainingTimeMS = theRemaining * meanTimeForTask
                             'simple method to compute remaining time
                             _timeLeft.Value = TimeSpan.FromMilliseconds(remainingTimeMS)
                         End Sub)
        End If
    End Sub
End Class
End Namespace
