' Shows one shared wait window with either a continuous progress bar or a marquee bar. GetInstance
' creates the form when none exists, ShowM notes the show time and a minimum display time, and
' Terminate waits out what remains of that time before closing and disposing the form. All state
' is kept in Shared fields, so the instance methods act on _currentInstance and not on Me.
' SetProgress, SetTitle and SetLabel call Refresh right away so changes paint even while the
' caller keeps the UI thread busy.
Imports LorviLin.Common.Language
Imports System.ComponentModel
Imports LorviLin.Common
Imports System.Drawing
Imports LorviLin.Engine.Tools.WindowsAPI
Imports System.Windows.Forms

Namespace Tools.UI
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=False)> Public Class WaitForm

#Region "Singleton"

    ''' <summary>
    ''' Stays Nothing until GetInstance creates it and goes back to Nothing after Terminate, so the
    ''' next GetInstance builds a new form.
    ''' </summary>
    Private Shared _currentInstance As WaitForm

    Private Shared _showDate As Date

    Private Shared _minimumTimeSpan As TimeSpan


    Private Sub New(showProgress As Boolean)
        ' This call is required by the designer.

        Dim oldCi As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
        ' The controls are built under LorviLinUICulture so their localized resources match it,
        ' then the thread culture is put back.
        System.Threading.Thread.CurrentThread.CurrentUICulture = LangManager.LorviLinUICulture
        Me.InitializeComponent()
        System.Threading.Thread.CurrentThread.CurrentUICulture = oldCi

        ' Continuous mode starts at 0 so SetProgress can fill the bar, and marquee mode just
        ' animates.
        If showProgress Then
            ProgressBar.Style = ProgressBarStyle.Continuous
            ProgressBar.Value = 0
        Else
            ProgressBar.Style = ProgressBarStyle.Marquee
            ProgressBar.MarqueeAnimationSpeed = 30
        End If
        _showDate = Date.MinValue

        ' Add any initialization after the InitializeComponent() call.


    End Sub

    ''' <summary>
    ''' showProgress only matters when a new form is created; with createIfNone False the result is
    ''' Nothing if no form exists.
    ''' </summary>
    Public Shared Function GetInstance(Optional showProgress As Boolean = True, Optional createIfNone As Boolean = True) As WaitForm

        If _currentInstance Is Nothing AndAlso createIfNone Then
            _currentInstance = New WaitForm(showProgress)
        End If

        Return _currentInstance

    End Function


#End Region

    Public Sub ShowM(delay As Integer)
        If _currentInstance IsNot Nothing Then

            ' delay is in milliseconds, so ShowM(1500) keeps the form up for at least 1.5 seconds.
            _minimumTimeSpan = New TimeSpan(0, 0, 0, 0, delay)
            _showDate = Date.Now

            If Not _currentInstance.Visible Then
                _currentInstance.Show(ManagedWindow.OfCurrentProcessMainWindow())
            End If
        End If
    End Sub

    Public Sub Terminate()
        If _currentInstance IsNot Nothing Then

            ' Example: after ShowM(1000), calling Terminate 300 ms later loops for about 700 ms,
            ' repainting the form on each pass.
            Dim elapsed = Date.Now.Subtract(_showDate)

            While (elapsed < _minimumTimeSpan)
                _currentInstance.Refresh()
                If ProgressBar.Style = ProgressBarStyle.Marquee Then
                    Threading.Thread.Sleep(10)
                Else
                    Threading.Thread.Sleep(100)
                End If
                elapsed = Date.Now.Subtract(_showDate)
            End While

            If _currentInstance IsNot Nothing AndAlso Not _currentInstance.IsDisposed Then
                _currentInstance.Close()
                _currentInstance.Dispose()
                _currentInstance = Nothing
            End If
        End If
    End Sub

    Public Sub SetProgress(progress As Double)

        If _currentInstance IsNot Nothing Then

            ' Out-of-range values are reset to 0, not clamped, so 120 shows as 0; CInt then
            ' rounds, so 42.6 becomes 43.
            If progress > 100 OrElse progress < 0 Then
                progress = 0
            End If

            Try
                Dim progInt As Integer = CInt(progress)
                ' When the rounded value is unchanged, the Refresh is skipped.
                If _currentInstance.ProgressBar.Value = progInt Then
                    Return
                End If
                _currentInstance.ProgressBar.Value = progInt
                _currentInstance.Refresh()
            Catch
            End Try

        End If

    End Sub

    Public Sub SetTitle(text As String)
        If _currentInstance IsNot Nothing Then
            Try
                _currentInstance.labelTitle.Text = text
                _currentInstance.Refresh()
            Catch
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Like SetTitle, any failure while setting the text is swallowed.
    ''' </summary>
    Public Sub SetLabel(Text As String)
        If _currentInstance IsNot Nothing Then
            Try
                _currentInstance.labelCurrentAction.Text = Text
                _currentInstance.Refresh()
            Catch
            End Try
        End If
    End Sub

End Class
End Namespace
