' Floating window for the colors toolbar that places itself near the left edge of the
' presentation's slide pane. It turns into a docked task pane when dragged against the pane's left
' or right edge. The window tracks its position through its right edge and compares it with the
' right edge seen on the previous move, so docking triggers only when moving toward that edge.
' Docking opens the hosted pane with the same view model and closes this window.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.ColorsToolbar
Partial Public Class ColorsWindow
    ''' <summary>
    ''' Distance between last X (when moving left or right) and current X (where we have to dock on sides) 
    ''' </summary>
    Private Const DockingOffset As Integer = 10
    ''' <summary>
    ''' Place where we want to dock the window
    ''' </summary>
    Private ReadOnly Property WorkingAreaRectangle As RectangleF
        Get
            Return _pres.GetSlidePaneRectangle(False)
        End Get
    End Property

    ''' <summary>
    ''' Derived right edge; setting it moves Left so the width is kept.
    ''' </summary>
    Private Property Right As Double
        Get
            Return Left + Width
        End Get
        Set(value As Double)
            Left = value - Width
        End Set
    End Property

    Private ReadOnly Property MovedRight As Boolean
        Get
            Return Right > _lastX
        End Get
    End Property

    ''' <summary>
    ''' Right edge recorded at the end of each move; it starts at 0 before the first move.
    ''' </summary>
    Private _lastX As Double
    Private ReadOnly Property MovedLeft As Boolean
        Get
            Return Right < _lastX
        End Get
    End Property

    Private ReadOnly Property IsInRightDockingSpace As Boolean
        Get
            ' True only inside a 10-unit band just inside the slide pane's right edge: with a
            ' right edge of 1000, Right must be above 990 and below 1000.
            Return Right > WorkingAreaRectangle.Right - DockingOffset AndAlso Right < WorkingAreaRectangle.Right
        End Get
    End Property

    Private ReadOnly Property IsInLeftDockingSpace As Boolean
        Get
            Return Left < WorkingAreaRectangle.Left + DockingOffset AndAlso Left > WorkingAreaRectangle.Left
        End Get
    End Property

    ''' <summary>
    ''' Set owner and show
    ''' </summary>
    Public Overloads Sub Show()
        Me.SetOwner(New IntPtr(Engine.Instance.GetMainWindowHandle))
        MyBase.Show()
    End Sub

    Private Sub UpdatePosition()
        ' Horizontal placement is scaled by the pane height. A pane at Left 100 with height 600
        ' puts the window's right edge at 178 and its top 30 below the pane top.
        Right = WorkingAreaRectangle.Left + WorkingAreaRectangle.Height * 0.13
        Top = WorkingAreaRectangle.Top + WorkingAreaRectangle.Height * 0.05
    End Sub

    Private ReadOnly _pres As Presentation

    Public Sub New(viewModel As ColorsToolbarViewModel, presentation As Presentation)
        InitializeComponent()
        DataContext = viewModel
        _pres = presentation
    End Sub

#Region "Docking logic"

    Private Sub OnWindowContentRendered() Handles Me.ContentRendered
        ' The handler is attached before positioning, so the initial UpdatePosition also passes
        ' through OnMoved and records _lastX.
        AddHandler LocationChanged, Sub() OnMoved()
        UpdatePosition()
    End Sub

    Private Sub OnMoved()
        If MovedRight AndAlso IsInRightDockingSpace Then
            DockOn(MsoCTPDockPosition.msoCTPDockPositionRight)
        Else
            If MovedLeft AndAlso IsInLeftDockingSpace Then DockOn(MsoCTPDockPosition.msoCTPDockPositionLeft)
        End If
        _lastX = Right
    End Sub

    Private Sub DockOn(position As MsoCTPDockPosition)
        ColorsToolbarHostForm.ShowPane(CType(DataContext, ColorsToolbarViewModel), position)
        Close()
    End Sub

#End Region

End Class
End Namespace
