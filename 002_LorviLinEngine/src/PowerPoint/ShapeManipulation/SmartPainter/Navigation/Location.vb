' Brings a slide, slide master or custom layout into view in the PowerPoint window that shows its
' presentation. Show fixes the order: find the window, activate it, then adjust its view, with
' each subclass supplying the search and the view setup. Every search scans all application
' windows and throws an ErrorMessageException when the target belongs to none of them.
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Extensions
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ShapeManipulation.SmartPainter.Navigation
    Friend MustInherit Class Location

        Protected ReadOnly Application As Application

#Region "Ctor"
        Protected Sub New(app As Application)
            Application = app
        End Sub
#End Region

#Region "Show"
        ''' <summary>
        ''' FindWindow throws rather than returning Nothing, so Activate is never reached without a
        ''' window.
        ''' </summary>
        Public Sub Show()
            Dim window = FindWindow()
            window.Activate()
            SetupView(window)
        End Sub

        Protected MustOverride Function FindWindow() As DocumentWindow

        Protected MustOverride Sub SetupView(window As DocumentWindow)
#End Region

    End Class

    Friend Class SlideLocation
        Inherits Location

        Private ReadOnly _slide As Slide

#Region "Ctor"
        Public Sub New(application As Application, slide As Slide)
            MyBase.New(application)
            _slide = slide
        End Sub
#End Region

#Region "Show"
        ''' <summary>
        ''' Returns the first window whose presentation's slide list contains the slide.
        ''' </summary>
        Protected Overrides Function FindWindow() As DocumentWindow
            For Each window As DocumentWindow In Application.Windows
                If window.Presentation.Slides.ToList().Contains(_slide) Then Return window
            Next

            Throw New ErrorMessageException("Could not find slide in presentation slides")
        End Function

        ''' <summary>
        ''' Any view other than normal is switched through slide view to normal before jumping to
        ''' the slide by its index; in normal view, GotoSlide is called directly.
        ''' </summary>
        Protected Overrides Sub SetupView(window As DocumentWindow)
            Dim currentViewType = window.ActualViewType()
            If currentViewType <> PpViewType.ppViewNormal Then
                window.ViewType = PpViewType.ppViewSlide
                window.ViewType = PpViewType.ppViewNormal
            End If
            window.View.GotoSlide(_slide.SlideIndex)
        End Sub

#End Region
    End Class

    Friend Class MasterLocation
        Inherits Location

        Private ReadOnly _master As Master

#Region "Ctors"
        Public Sub New(application As Application, master As Master)
            MyBase.New(application)
            _master = master
        End Sub
#End Region

#Region "Show"
        ''' <summary>
        ''' Compares masters by reference across every open window's presentation.
        ''' </summary>
        Protected Overrides Function FindWindow() As DocumentWindow
            For Each window As DocumentWindow In Application.Windows
                For Each master As Master In window.Presentation.MastersList(False)
                    If master Is _master Then Return window
                Next
            Next

            Throw New ErrorMessageException("Could not find master in presentation masters")
        End Function

        ''' <summary>
        ''' Leaves the view alone only when it is already slide master view; otherwise it switches
        ''' to master thumbnails. The master itself is not selected.
        ''' </summary>
        Protected Overrides Sub SetupView(window As DocumentWindow)
            If window.ActualViewType() <> PpViewType.ppViewSlideMaster Then
                window.ViewType = PpViewType.ppViewMasterThumbnails
            End If
        End Sub
#End Region
    End Class

    Friend Class CustomLayoutLocation
        Inherits Location

        Private ReadOnly _layout As CustomLayout

#Region "Ctors"
        Public Sub New(application As Application, layout As CustomLayout)
            MyBase.New(application)
            _layout = layout
        End Sub
#End Region

#Region "Show"
        Protected Overrides Function FindWindow() As DocumentWindow
            For Each window As DocumentWindow In Application.Windows
                For Each master As Master In window.Presentation.MastersList(False)
                    If master.LayoutsList().Contains(_layout) Then
                        Return window
                    End If
                Next
            Next
            Throw New ErrorMessageException("Could not find custom layout in presentation masters")
        End Function

        ''' <summary>
        ''' Same view switch as MasterLocation, followed by selecting the layout.
        ''' </summary>
        Protected Overrides Sub SetupView(window As DocumentWindow)
            Dim currentViewType = window.ActualViewType()
            If currentViewType <> PpViewType.ppViewSlideMaster Then
                window.ViewType = PpViewType.ppViewMasterThumbnails
            End If
            _layout.Select()
        End Sub
#End Region
    End Class
End Namespace
