' Sets up a slider demo view whose data context is a view model holding an integer view size,
' which two bound commands change one step at a time. The setter raises a change notification only
' when the value actually differs, so bindings refresh without redundant events.
Imports System.Windows
Imports System.Windows.Controls
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace Tools.DesignSystem.Demos
Public Class SliderDemo
    Public Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        DataContext = New SliderDemoViewModel()
    End Sub
End Class

Public Class SliderDemoViewModel
    Inherits NotifyPropertyChangedBase
    Public Sub New()
        DecreaseViewSize = New ActionCommand(Sub()
                                                 ' The lower bound is -2. Stepping down from 0 goes
                                                 ' 0, -1, -2 and then stops.
                                                 If ViewSize > -2 Then
                                                     ViewSize -= 1
                                                 End If
                                             End Sub, True, "Design System slider demo decrease")
        IncreaseViewSize = New ActionCommand(Sub()
                                                 ' The upper bound of 2 mirrors the decrease check.
                                                 ' The setter itself does not clamp, so only these
                                                 ' commands keep the range at -2 to 2.
                                                 If ViewSize < 2 Then
                                                     ViewSize += 1
                                                 End If
                                             End Sub, True, "Design System slider demo increase")
    End Sub

    Public Property DecreaseViewSize As Input.ICommand
    Public Property IncreaseViewSize As Input.ICommand

    Private _viewSize As Integer

    Public Property ViewSize As Integer
        Get
            Return _viewSize
        End Get
        Set(value As Integer)
            If _viewSize <> value Then
                _viewSize = value

                NotifyPropertyChanged()
            End If
        End Set
    End Property
End Class
End Namespace
