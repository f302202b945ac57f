' Search box code-behind that raises SearchStart with the trimmed input whenever a search should
' run. That happens on Enter, on reset, or 300 ms after the last keystroke through a restartable
' timer. Each text change also swaps the reset and search buttons so only one is shown. Down and
' PageDown are passed out through FocusNextLogicalElement so the host can move focus.
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Namespace Tools.UI.WPF
Public Class SearchPane
    Private Const RefreshInterval As Integer = 300
    Public Event SearchStart(ByRef input As String)
    Public Event FocusNextLogicalElement(e As KeyEventArgs)
    ''' <summary>
    ''' A Windows Forms timer ticks on the thread that started it, so its handler can touch the
    ''' controls directly.
    ''' </summary>
    Private ReadOnly _autoSearchTimer As New Windows.Forms.Timer()
    Private _isfilterOn As Boolean = False

    Friend ReadOnly Property IsFilterOn As Boolean
        Get
            Return _isfilterOn
        End Get
    End Property

    Public Sub New()
        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().  
        AddHandler _autoSearchTimer.Tick, Sub() OnTimerTimeout()
    End Sub

    Sub StartSearch(Optional sender As Object = Nothing, Optional e As RoutedEventArgs = Nothing)
        ' The filter counts as on only for non-blank text. Whitespace-only input searches with an
        ' empty string and clears the flag.
        _isfilterOn = (Not inputText.Text.Trim() = "")
        RaiseEvent SearchStart(inputText.Text.Trim())
    End Sub

    Private Sub OnTimerTimeout()
        ' Prevent excessive use of the search service while typing
        _autoSearchTimer.Stop()
        Common.Logging.Log.Info("Search refresh : OnTimerTimeout : " & RefreshInterval.ToString & "ms")
        StartSearch()
    End Sub

    Private Sub OnKeyDownHandler(ByVal sender As Object,
                                  ByVal e As KeyEventArgs)
        Select Case e.Key
            Case Key.Enter
                StartSearch()
            Case Key.Down, Key.PageDown
                RaiseEvent FocusNextLogicalElement(e)
            Case Else
        End Select
    End Sub

    Private Sub resetBtn_Click(sender As Object, e As RoutedEventArgs) Handles resetBtn.Click
        ' Clearing the text also fires TextChanged, which restarts the timer. So a second search
        ' follows 300 ms after this immediate one.
        If Not (inputText.Text.Trim.Equals("")) Then
            inputText.Text = ""
            StartSearch()
        End If
    End Sub

    Private Sub inputText_TextChanged(sender As Object, e As TextChangedEventArgs) Handles inputText.TextChanged
        ' Prevent excessive use of the search service while typing
        _autoSearchTimer.Stop()
        _autoSearchTimer.Interval = RefreshInterval
        _autoSearchTimer.Start()

        If (Not inputText.Text.Trim.Equals("")) Then
            If (resetBtn.Visibility = Windows.Visibility.Hidden) Then
                resetBtn.Visibility = Windows.Visibility.Visible
            End If
            If (btnSearch.Visibility = Windows.Visibility.Visible) Then
                btnSearch.Visibility = Windows.Visibility.Hidden
            End If
        Else
            If (resetBtn.Visibility = Windows.Visibility.Visible) Then
                resetBtn.Visibility = Windows.Visibility.Hidden
            End If
            If (btnSearch.Visibility = Windows.Visibility.Hidden) Then
                btnSearch.Visibility = Windows.Visibility.Visible
            End If
        End If
    End Sub

End Class
End Namespace
