' Shows a floating WPF banner over the slide pane of a PowerPoint window while the current slide
' is locked. Every 500 ms and on each slide change, the banner checks the view type, whether its
' own document window is active and whether the active slide is locked. It then either shows and
' positions itself or hides. LockedSlideBannerDisplayer creates a banner for a presentation that
' has a window.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.UserEvents
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.Extensions
Imports System.Windows

Namespace PowerPoint.ShapeManipulation.Locker

    Public Class LockedSlideBanner
        Inherits Window

        Private ReadOnly _eventSource As SlideChangedEventSource
        Private ReadOnly _pres As Presentation
        Private ReadOnly _presentationViewTypeWatcher As IPresentationViewTypeWatcher
        ''' <summary>
        ''' This field is not read-only because it is re-read from the presentation when the handle
        ''' comparison fails.
        ''' </summary>
        Private _associatedPowerpointWindow As DocumentWindow

        ''' <summary>
        ''' Vertical gap between the top of the slide pane and the banner.
        ''' </summary>
        Private Const Offset = 16

        ''' <summary>How often the banner checks the view, the slide and the window.</summary>
        Private Shared ReadOnly RefreshInterval As TimeSpan = TimeSpan.FromMilliseconds(500)

        Private ReadOnly _timer As New Threading.DispatcherTimer With {.Interval = RefreshInterval}

        Public Sub New(viewModel As LockedSlideBannerViewModel, eventSource As SlideChangedEventSource, pres As Presentation, presentationViewTypeWatcher As IPresentationViewTypeWatcher)
            InitializeComponent()
            DataContext = viewModel
            _eventSource = eventSource
            _pres = pres
            _presentationViewTypeWatcher = presentationViewTypeWatcher
            ' Remembers the window that is active at creation as the one this banner belongs to.
            _associatedPowerpointWindow = pres.TryGetActiveWindow()
            AddHandler _eventSource.SlideChanged, AddressOf OnSlideChanged
            AddHandler _timer.Tick, AddressOf OnTick
            _timer.Start()
        End Sub

        Private Sub OnTick(sender As Object, e As EventArgs)
            SetPositionAndVisibility()
        End Sub

        Private Sub OnSlideChanged(lastslide As Slide)
            SetPositionAndVisibility()
        End Sub

        Private Sub SetPositionAndVisibility()
            ' Outside normal view the banner hides. When another window is active, or the active
            ' presentation has no slides, it keeps its current state. Otherwise it follows the
            ' lock state of the active slide.
            If _presentationViewTypeWatcher.GetActualViewType(_pres) <> PpViewType.ppViewNormal Then
                Hide()
            ElseIf Not IsActiveWindowAssociatedWindow() OrElse Not Engine.PowerPoint.Application.TryGetActivePresentation()?.HasSlides = True Then
                Return
            Else
                Dim currentSlide = Engine.PowerPoint.Application.TryGetActiveSlide()
                If currentSlide.IsLocked() Then
                    RefreshPositionOrHide()
                Else
                    Hide()
                End If
            End If
        End Sub

        Private Function IsActiveWindowAssociatedWindow() As Boolean
            Try
                ' Compares native window handles. If reading either one throws, the stored window
                ' is re-read from the presentation and this call returns False.
                Dim activeWinHWND = Engine.PowerPoint.Application.TryGetActiveWindow().HWND
                Dim ownerWinHWND = _associatedPowerpointWindow.HWND
                Return activeWinHWND = ownerWinHWND
            Catch ex As Exception
                _associatedPowerpointWindow = _pres.TryGetActiveWindow()
                Return False
            End Try
        End Function

        Private Sub RefreshPositionOrHide()
            Try
                Dim cr = _pres.GetSlidePaneRectangle(False)
                Show()
                Top = cr.Top + Offset
                ' Centres the banner horizontally. For example, a pane at Left 100 with Width 800
                ' and a banner 200 wide gives 100 + 400 - 100 = 400.
                Left = cr.Left + cr.Width / 2 - ActualWidth / 2
            Catch ex As Exception
                ' If the pane rectangle cannot be read, the banner hides rather than staying at an
                ' old position.
                Hide()
            End Try
        End Sub
    End Class

    Public Class LockedSlideBannerDisplayer
        Public Sub AddNewLockedSlideBanner(ByVal pres As Microsoft.Office.Interop.PowerPoint.Presentation)
            If pres.IsWindowless() Then Return

            Dim viewModel As LockedSlideBannerViewModel = New LockedSlideBannerViewModel()
            Dim slideChangedEventSource As SlideChangedEventSource = New SlideChangedEventSource(pres, Engine.PowerPoint.Application)
            Dim presentationViewTypeWatcher As IPresentationViewTypeWatcher = NinjectKernel.[Get](Of IPresentationViewTypeWatcher)()
            ' The banner starts its own timer in its constructor, so this method neither keeps nor
            ' shows it.
            Dim x As LockedSlideBanner = New LockedSlideBanner(viewModel, slideChangedEventSource, pres, presentationViewTypeWatcher)
        End Sub

    End Class
End Namespace
