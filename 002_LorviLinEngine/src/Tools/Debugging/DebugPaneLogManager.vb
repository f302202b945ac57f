' Copies log4net events into the debug pane's list. The constructor takes the shared debug memory
' appender, gives it a one-line pattern layout and prepares a background thread. Once
' StartLogWatcher runs that thread, it drains the appender's buffered events once a second and
' turns each event into one or more list lines. Every line reaches the list through the public
' AddItem, which uses BeginInvoke to move onto the pane's UI thread when called from the watcher.
' StopLogWatcher clears the shared flag and waits for the loop to see it, which can take up to a
' second because of the sleep.
Imports System.Text.RegularExpressions
Imports log4net
Imports log4net.Core
Imports log4net.Layout
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Language
Imports Log = LorviLin.Common.Logging.Log

Namespace Tools.Debugging
    Public Class DebugPaneLogManager
#Region "Private members"
        Private ReadOnly _debugPane As DebugPane
        ''' <summary>
        ''' The watcher thread reads this flag before each pass and StopLogWatcher clears it, so the
        ''' loop only stops between one-second sleeps.
        ''' </summary>
        Private _logWatching As Boolean = True
        Private ReadOnly _logWatcherThread As Threading.Thread
        Private ReadOnly _ourAppender As log4net.Appender.MemoryAppender
#End Region
#Region "Needed for restart log watching baked into DebugPane"
        ''' <summary>
        ''' Has the same signature as the public AddItem(String), so BeginInvoke can call that
        ''' method again on the UI thread.
        ''' </summary>
        Private Delegate Sub ThreadSafeAddItem(ByVal [message] As String)
#End Region
#Region "Constructor"
        Public Sub New(ByVal pane As DebugPane)
            _ourAppender = Log.GetDebugAppender
            ' The layout is set and activated on the appender, but the lines shown in the pane are
            ' built by GetLoggingEventItem from the event's level, timestamp and message, not from
            ' this pattern.
            _ourAppender.Layout = New PatternLayout("%-7level %date{ISO8601} %11thread   %message%newline")
            _ourAppender.ActivateOptions()

            _debugPane = pane
            If _ourAppender IsNot Nothing Then
                _logWatcherThread = New Threading.Thread(AddressOf LogWatcher)
                _logWatcherThread.Name = "Log Watcher"
                ' This is a background thread, so it does not keep the process alive if
                ' StopLogWatcher is never called.
                _logWatcherThread.IsBackground = True
            End If
        End Sub

#End Region
#Region "Log file watcher methods"
        Public Sub StartLogWatcher()
            If _ourAppender IsNot Nothing Then _logWatcherThread.Start()
        End Sub
        Public Sub StopLogWatcher()
            _logWatching = False
            If _logWatcherThread.IsAlive Then
                _logWatcherThread.Join()
            End If
        End Sub
        <DebuggerNonUserCode>
        Private Sub LogWatcher()
            Try
                While _logWatching
                    Dim events As LoggingEvent() = GetLoggingEvents()
                    If events IsNot Nothing AndAlso events.Any() Then
                        ' The buffer is cleared right after it is read, so the next pass only sees
                        ' events logged since then.
                        _ourAppender.Clear()
                        For Each loggingEvent As LoggingEvent In events
                            AddItem(loggingEvent)
                        Next
                    End If

                    Threading.Thread.Sleep(1000)
                End While
            Catch
            End Try
        End Sub
#End Region
#Region "Private methods"
        ''' <summary>
        ''' Adds the formatted event line first. If the event carries an exception with a stack
        ''' trace, it then adds a line with the exception type and message, followed by one list
        ''' line per piece of the trace.
        ''' </summary>
        Private Sub AddItem(ByVal loggingEvent As LoggingEvent)
            AddItem(GetLoggingEventItem(loggingEvent))

            Dim trace As String = loggingEvent.ExceptionObject?.StackTrace
            If trace IsNot Nothing Then
                AddItem($"  {TypeName(loggingEvent.ExceptionObject)}: {loggingEvent.ExceptionObject.Message}")
                For Each line As String In trace.Split(vbCr)
                    AddItem(line)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Matches messages that start with word characters, a dot, word characters, a colon and
        ''' digits, such as "Parser.Read:42 opened file". Every part may be empty, so even ".: text"
        ''' matches. For a match, the first space-separated token is dropped, leaving "opened file".
        ''' </summary>
        Private Shared ReadOnly LogWithSourceInformationRegex As New Regex("^\w*\.\w*:\d*", RegexOptions.Compiled)
        Private Shared Function GetLoggingEventItem(loggingEvent As LoggingEvent) As String
            Try
                Dim item As String = loggingEvent.RenderedMessage
                If LogWithSourceInformationRegex.IsMatch(item) Then
                    Dim splits As String() = item.Split(" ").Skip(1).ToArray()
                    item = String.Join(" ", splits).Trim(" ")
                End If

                ' The level name is prefixed only for levels other than Debug and Info. For
                ' example, a Warn event at 14:03:07.25 with item "x" gives " WARN 14:03:07.2 x",
                ' while an Info event gives " 14:03:07.2 x". The "f" specifier keeps only tenths
                ' of a second.
                Return $"{If(loggingEvent.Level <> Level.Debug AndAlso loggingEvent.Level <> Level.Info, " " & loggingEvent.Level.Name, "")} {loggingEvent.TimeStamp:HH:mm:ss.f} {item}"
            Catch
                Return loggingEvent.RenderedMessage
            End Try
        End Function

        Private Function GetLoggingEvents() As LoggingEvent()
            Try
                Return _ourAppender.GetEvents()
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' This property is Shared, so the setting applies to every instance. ScrollIfNeeded reads
        ''' it on the UI thread.
        ''' </summary>
        Public Shared Property AutoScroll As Boolean
        Public Sub AddItem(txt As String)
            ' From the watcher thread, the call is queued on the pane's UI thread and returns
            ' without waiting. Lines keep their order but appear slightly later.
            If _debugPane.InvokeRequired Then
                Dim d As New ThreadSafeAddItem(AddressOf AddItem)
                _debugPane.BeginInvoke(d, New Object() {txt})
            Else
                _debugPane.lvLogs.Items.Add(txt)
                ScrollIfNeeded()
            End If
        End Sub

        Private Sub ScrollIfNeeded()
            Try
                If AutoScroll Then
                    ' Selecting the last item brings it into view, and clearing the selection
                    ' right after leaves nothing highlighted.
                    _debugPane.lvLogs.SelectedIndex = _debugPane.lvLogs.Items.Count - 1
                    _debugPane.lvLogs.SelectedIndex = -1
                End If
            Catch
            End Try
        End Sub


#End Region

    End Class
End Namespace
