' Base WPF window that, when shown modally, takes the host's active window handle, uses it as
' owner if no owner was given, and centers itself over that window's rectangle using InnerWidth
' and InnerHeight. Closing hands focus back to the WPF owner, or to the saved handle when there is
' none. ShowDialog must run before Close, because it stores the handle that Close uses. Dependency
' properties expose size, command, step and loading values for bindings. A left-button press
' anywhere on the window drags it.
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Interop
Imports LorviLin.Common
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace Activation.UI
''' <summary>
''' Window automatically centered on the UI frame, keeping track of its owner
''' </summary>
<Reflection.Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
Public MustInherit Class LorviLinWindow
    Inherits Window

    Public Shared ReadOnly InnerWidthProperty As DependencyProperty = DependencyProperty.Register(NameOf(InnerWidth), GetType(Integer), GetType(LorviLinWindow), New PropertyMetadata())
    Public Shared ReadOnly InnerHeightProperty As DependencyProperty = DependencyProperty.Register(NameOf(InnerHeight), GetType(Integer), GetType(LorviLinWindow), New PropertyMetadata())
    Public Shared ReadOnly OkButtonCommandProperty As DependencyProperty = DependencyProperty.Register(NameOf(OkButtonCommand), GetType(ICommand), GetType(LorviLinWindow), New PropertyMetadata())
    Public Shared ReadOnly CrossButtonCommandProperty As DependencyProperty = DependencyProperty.Register(NameOf(CrossButtonCommand), GetType(ICommand), GetType(LorviLinWindow), New PropertyMetadata())
    Public Shared ReadOnly StepCountProperty As DependencyProperty = DependencyProperty.Register(NameOf(StepCount), GetType(Integer), GetType(LorviLinWindow), New PropertyMetadata())
    Public Shared ReadOnly StepIndexProperty As DependencyProperty = DependencyProperty.Register(NameOf(StepIndex), GetType(Integer), GetType(LorviLinWindow), New PropertyMetadata())
    Public Shared ReadOnly LoadingProperty As DependencyProperty = DependencyProperty.Register(NameOf(Loading), GetType(Boolean), GetType(LorviLinWindow), New PropertyMetadata())

    ''' <summary>
    ''' Set by ShowDialog and read by Close to restore focus when there is no owner; it stays zero
    ''' if Close runs without a prior ShowDialog.
    ''' </summary>
    Private _activeWindowHandle As IntPtr

    Protected Sub New(Optional owner As Window = Nothing)
        MyBase.New()
        Me.Owner = owner
        AddHandler MouseDown, AddressOf LorviLinWindow_OnMouseDown
    End Sub

    Public Property InnerWidth() As Integer
        Get
            Return GetValue(InnerWidthProperty)
        End Get
        Set(value As Integer)
            SetValue(InnerWidthProperty, value)
        End Set
    End Property

    Public Property InnerHeight() As Integer
        Get
            Return GetValue(InnerHeightProperty)
        End Get
        Set(value As Integer)
            SetValue(InnerHeightProperty, value)
        End Set
    End Property

    Public Property OkButtonCommand() As ICommand
        Get
            Return GetValue(OkButtonCommandProperty)
        End Get
        Set(value As ICommand)
            SetValue(OkButtonCommandProperty, value)
        End Set
    End Property

    Public Property CrossButtonCommand() As ICommand
        Get
            Return GetValue(CrossButtonCommandProperty)
        End Get
        Set(value As ICommand)
            SetValue(CrossButtonCommandProperty, value)
        End Set
    End Property

    Public Property StepCount() As Integer
        Get
            Return GetValue(StepCountProperty)
        End Get
        Set(value As Integer)
            SetValue(StepCountProperty, value)
        End Set
    End Property

    Public Property StepIndex() As Integer
        Get
            Return GetValue(StepIndexProperty)
        End Get
        Set(value As Integer)
            SetValue(StepIndexProperty, value)
        End Set
    End Property

    Public Property Loading() As Boolean
        Get
            Return GetValue(LoadingProperty)
        End Get
        Set(value As Boolean)
            SetValue(LoadingProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' DragMove is called only for the left button, because WPF throws when DragMove runs without
    ''' the left button held down.
    ''' </summary>
    Private Sub LorviLinWindow_OnMouseDown(sender As Object, e As MouseButtonEventArgs)
        If (e.ChangedButton = MouseButton.Left) Then
            DragMove()
        End If
    End Sub

    ''' <summary>
    ''' Shadows means only calls made through this type or a subclass reach this version; a call
    ''' through a plain Window reference runs the base ShowDialog with no centering.
    ''' </summary>
    Public Overridable Shadows Sub ShowDialog()
        _activeWindowHandle = GetActiveWindowHandle()
        If Owner Is Nothing Then
            Me.SetOwner(_activeWindowHandle)
        End If

        ' Centering runs before the modal loop starts so the window opens in place; its failures
        ' are only logged, so the dialog still shows.
        TryCenterWindow(_activeWindowHandle)

        MyBase.ShowDialog()
    End Sub

    ''' <summary>
    ''' The base close runs first, then focus is moved back to the owner, or to the handle saved by
    ''' ShowDialog when there is no owner.
    ''' </summary>
    Protected Overridable Shadows Sub Close()
        MyBase.Close()

        If Owner Is Nothing Then
            NativeAPI.SetFocus(_activeWindowHandle)
        Else
            Owner.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Returns the engine's main window handle; if that call throws outside Word, it logs and
    ''' rethrows so ShowDialog aborts, while inside Word it falls back to the managed window's
    ''' handle.
    ''' </summary>
    Friend Shared Function GetActiveWindowHandle() As IntPtr
        Try
            Dim handle = New IntPtr(Engine.Instance.GetMainWindowHandle())
            Return handle
        Catch ex As Exception
            If Not Engine.IsWord Then
                LorviLin.Common.Logging.Log.Error("Failed to retrieved main window handle, LorviLinWindow won't be displayed")
                Throw
            End If

            Dim managedHandle = Engine.Word.GetOffice2010ManagedWindow(Nothing).Handle
            LorviLin.Common.Logging.Log.Info($"Could not retrieve normal Word handle, got 2010 managed window handle instead: {managedHandle}")
            Return managedHandle
        End Try
    End Function

    Private Sub TryCenterWindow(windowHandle As IntPtr)
        Try
            Dim managedWindow As New ManagedWindow(windowHandle)
            Dim parentRectangle = WindowPosition.GetRectangle(managedWindow)
            CenterWindow(parentRectangle)
        Catch ex As Exception
            LorviLin.Common.Logging.Log.Error("Could not center window", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Window size is forced to the inner size, and the window is offset by half the spare space on
    ''' each axis; with parent top 100, height 600 and InnerHeight 400, Top becomes 100 + (600 -
    ''' 400) / 2 = 200.
    ''' </summary>
    Private Sub CenterWindow(parentRectangle As RectangleF)
        Me.Top = parentRectangle.Top + (parentRectangle.Height - InnerHeight) / 2
        Me.Height = InnerHeight
        Me.Left = parentRectangle.Left + (parentRectangle.Width - InnerWidth) / 2
        Me.Width = InnerWidth
    End Sub
End Class
End Namespace
