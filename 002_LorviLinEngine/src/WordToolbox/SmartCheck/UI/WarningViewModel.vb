' Tree node view model for one Smart Check warning, reading its texts, description and status from
' the wrapped IWarning for display. The status picks the icon and decides whether the fix can be
' used. A fix can come from the Enter key, the item's button handler or FixCommand, and all of
' them end in Fix. Fix asks Engine.Word.TryToFixWarning to repair the warning, then raises change
' notifications so bindings re-read the new state. Selecting the node moves the document focus to
' the warning through an override of OnPropertyChanged.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Word
Imports LorviLin.Engine.WordToolbox.SmartCheck.Warnings
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Common.Helpers

Namespace WordToolbox.SmartCheck.UI
<System.Reflection.Obfuscation(Exclude:=True, Feature:="default")>
Public Class WarningViewModel
    Inherits TreeViewItemViewModel
    Implements IFixable

    ''' <summary>
    ''' Icons are loaded once per type and shared by every warning node.
    ''' </summary>
    Protected Shared ReadOnly WarningIcon As BitmapImage = ImagesHelper.LoadBitmapImage("pack://application:,,,/Jalbera.LorviLin.Engine;component/Resources/SmartCheck_warning.png")

    Private Shared ReadOnly CheckIcon As BitmapImage = ImagesHelper.LoadBitmapImage("pack://application:,,,/Jalbera.LorviLin.Engine;component/Resources/SmartCheck_check.png")
    Protected Warning As IWarning
    Public ReadOnly Property Description As String
        Get
            Return Warning.Description
        End Get
    End Property

    Overridable ReadOnly Property MainText As String
        Get
            Return Warning.CurrentTextWithContext
        End Get
    End Property
    Overridable ReadOnly Property SecondaryText As String
        Get
            Return Warning.CorrectTextWithContext
        End Get
    End Property
    Overridable ReadOnly Property Icon As BitmapImage
        Get
            Select Case Warning.Status
                Case CheckResult.ErrorDetected
                    Return WarningIcon
                Case CheckResult.NoError
                    Return CheckIcon
                Case CheckResult.UnexpectedBehaviour
                    Return WarningIcon
            End Select

            ' Reached only for a status outside the three handled values.
            Throw New InvalidEnumArgumentException("Status")
        End Get
    End Property

    Overridable ReadOnly Property IsFixButtonEnabled As Boolean Implements IFixable.IsFixButtonEnabled
        Get
            ' The base visibility is always Visible, so here the result depends only on the
            ' status; a subclass that overrides IsFixButtonVisible can disable the fix by hiding
            ' the button.
            Return Warning.Status <> CheckResult.NoError AndAlso Me.IsFixButtonVisible = Visibility.Visible
        End Get
    End Property
    Overridable ReadOnly Property IsFixButtonVisible As Visibility Implements IFixable.IsFixButtonVisible
        Get
            Return System.Windows.Visibility.Visible
        End Get
    End Property
    Sub New(w As IWarning,
                   parent As CategoryViewModel)
        MyBase.New(parent)
        Warning = w
    End Sub

    Overridable Property FixParameter As Object Implements IFixable.FixParameter
        Get
            Return Warning.FixParameter
        End Get
        Set(value As Object)
            ' Warnings supply their parameter from IWarning, so the setter always throws.
            Throw New InvalidOperationException("shouldn't be set on warnings")
        End Set
    End Property


    Private _fixCommand As ICommand

    Public ReadOnly Property FixCommand() As ICommand
        Get
            ' Created lazily on first read and reused afterwards, so bindings always get the same
            ' command instance.
            If _fixCommand Is Nothing Then
                _fixCommand = New ActionCommand(
                    AddressOf Me.FixButtonClick,
                    True,
                    $"Word Smart Check warning fix")
            End If
            Return _fixCommand
        End Get
    End Property

    Overridable ReadOnly Property FixButtonName As String
        Get
            Return Messages.Instance.SmartCheck.UI.Fix
        End Get
    End Property

    Protected Overridable Sub FixButtonClick(fixParameters As Object)
        Me.Fix((fixParameters))
    End Sub

    Overridable Sub Fix(fixParameters As Object) Implements IFixable.Fix
        ' The guard here makes every entry point respect a disabled fix, including direct calls.
        If Me.IsFixButtonEnabled Then
            Engine.Word.TryToFixWarning(Warning, fixParameters)
            OnPropertyChanged("MainText")
            OnPropertyChanged("SecondaryText")
            OnPropertyChanged("Icon")
            ' Passing True bubbles the change up through the parent nodes, so the nodes above and
            ' the settings view model are notified too.
            OnPropertyChanged("IsFixButtonEnabled", True)
        End If


    End Sub

    Friend Overrides Sub OnPropertyChanged(propertyName As String, Optional fireParentOrSetting As Boolean = False)
        If propertyName = "IsSelected" Then
            ' Raised on every change of IsSelected, so deselecting a node also calls Focus.
            Me.Focus()
        End If
        MyBase.OnPropertyChanged(propertyName, fireParentOrSetting)
    End Sub

    Private Sub Focus()
        Warning.Focus()
    End Sub


End Class
End Namespace
