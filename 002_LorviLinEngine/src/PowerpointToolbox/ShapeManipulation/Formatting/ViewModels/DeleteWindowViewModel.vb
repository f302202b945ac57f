' Lists the saved shape styles and deletes the ones the user picks. The view model loads its list
' once from the repository when it is built. After each deletion it reloads the list in place and
' raises change notifications for Styles and DeleteButtonEnabled. Deletion first asks for
' confirmation. It then reports any styles the repository refused to delete because they are in
' use.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.UserDialog
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.Tools.UI.UserPrompts.Warnings
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Engine.Tools.NinjectHelpers


Namespace PowerpointToolbox.ShapeManipulation.Formatting.ViewModels
    Public Class DeleteWindowViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _shapeStyleRepository As IShapeStyleRepository
        ''' <summary>
        ''' This list holds every style, team styles included. The Styles property filters it for
        ''' display.
        ''' </summary>
        Private ReadOnly _styles As List(Of ShapeStyleViewModel)

        Public Shared ReadOnly Property WindowTitle As String = Messages.PowerPoint.ShapeManipulation.Formatting.StylesDeleteWindowTitle

        ''' <summary>
        ''' A new collection is built on every read. Admins and integrators see all styles, while
        ''' other users see only styles that are not team styles.
        ''' </summary>
        Public ReadOnly Property Styles As ObservableCollection(Of ShapeStyleViewModel)
            Get
                If OptionSystem.IsAdminOrIntegrator Then
                    Return _styles.ToObservableCollection()
                Else
                    Return _styles.Where(Function(s) Not s.IsTeamStyle).ToObservableCollection()
                End If
            End Get
        End Property

        Public ReadOnly Property DeleteButtonEnabled As Boolean
            Get
                ' True as soon as any style in the full list is selected. The view must raise a
                ' refresh through RefreshEnabling for the button state to change.
                Return _styles.Any(Function(s) s.IsSelected)
            End Get
        End Property
        Public Property DeleteCommand As ICommand = New ActionCommand(AddressOf DeleteShapeStyles,
                                                                             True,
                                                                             "Delete selected styles")

        Public Sub New(ByVal shapeStyleRepository As IShapeStyleRepository)
            _shapeStyleRepository = shapeStyleRepository
            _styles = GetShapeStyleViewModels()
        End Sub

        Private Function GetShapeStyleViewModels() As List(Of ShapeStyleViewModel)
            Dim styles As IReadOnlyList(Of IShapeStyle) = _shapeStyleRepository.GetStyles()
            Return styles.Select(Function(s) New ShapeStyleViewModel(s)).ToList
        End Function

        Private Sub DeleteShapeStyles()
            Dim selectedStyles As List(Of IShapeStyle) =
                    _styles.Where(Function(s) s.IsSelected).
                    Select(Function(s) s.Style).
                    ToList
            Dim userChoice = AskForDeletionConfirmation(selectedStyles)
            ' Cancelling deletes nothing and leaves selections and the list unchanged.
            If userChoice = Message.UserChoices.Cancellation Then
                Return
            End If
            ' The repository returns the styles it could not delete because they are in use.
            Dim stylesInUse = _shapeStyleRepository.Delete(selectedStyles)
            ' The list is reloaded before the in-use message is shown, so the window already shows
            ' the new state while the message is open.
            RefreshAll()
            If stylesInUse.Any() Then
                Dim stylesInUseList As String = String.Join(Environment.NewLine, stylesInUse.Select(Function(style) style.Name))
                ShowMsgBox(Messages.PowerPoint.ShapeManipulation.Formatting.StylesDeleteFail & stylesInUseList, MsgBoxStyle.OkOnly)
            End If
        End Sub

        Private Function AskForDeletionConfirmation(ByVal selectedStyles As List(Of IShapeStyle)) As Message.UserChoices
            Dim confirmationMessage As String
            ' One style gives the singular message. Several are listed one per line with "- " in
            ' front: styles A and B become a new line, "- A", a new line, "- B".
            Select Case selectedStyles.Count
                Case 1
                    confirmationMessage = String.Format(Messages.PowerPoint.ShapeManipulation.Formatting.StylesDeleteConfirmationWindowBodySingular, selectedStyles(0).Name)
                Case > 1
                    Dim listedStylesToDelete As String = $"{Environment.NewLine}- {String.Join($"{Environment.NewLine}- ", selectedStyles.Select(Function(style) style.Name))}"
                    confirmationMessage = String.Format(Messages.PowerPoint.ShapeManipulation.Formatting.StylesDeleteConfirmationWindowBodyPlural, listedStylesToDelete)
                Case Else
                    ' Zero selected styles is treated as a caller error. The delete button is
                    ' meant to be disabled in that case.
                    Throw New ArgumentException("There is no selected style")
            End Select
            Dim userPromptService = NinjectKernel.Get(Of IUserPromptService)()
            Return userPromptService.Warn(
                New UserWarningParameters(Messages.PowerPoint.ShapeManipulation.Formatting.StylesDeleteConfirmationWindowTitle, confirmationMessage).
                                          WithCustomConfirmButtonText(Messages.Instance.Common.Delete))
        End Function

        Private Sub RefreshAll()
            RefreshShapeStyleViewModels()
            RefreshEnabling()
        End Sub

        Private Sub RefreshShapeStyleViewModels()
            ' The read-only list is cleared and refilled in place. The new view models start
            ' unselected, so every earlier selection is dropped.
            _styles.Clear()
            _styles.AddRange(GetShapeStyleViewModels())
            NotifyPropertyChanged(NameOf(Styles))
        End Sub

        Public Sub RefreshEnabling()
            NotifyPropertyChanged(NameOf(DeleteButtonEnabled))
        End Sub
    End Class

End Namespace
