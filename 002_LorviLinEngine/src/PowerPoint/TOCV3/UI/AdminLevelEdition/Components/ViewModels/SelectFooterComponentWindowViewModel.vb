' Drives a window that lets the user pick a shape on the title slide and insert it as a footer
' variable into a target text box. The constructor captures the active presentation and the
' current selection. UpdateSelectedShape validates that selection and fills either SelectedShape
' and FooterShapeName or ErrorMessage. LinkCommand closes the window, wraps the chosen shape in a
' FooterComponent named after FooterShapeName, and inserts its TextVariable into the target text
' at the cursor position recorded when the window opened.
Imports System.ComponentModel
Imports Microsoft.Office.Core
Imports LorviLin.Common
Imports LorviLin.Common.Wpf
Imports System.Windows.Input
Imports LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Controls
Imports LorviLin.Engine.Tools.LorviLinTheme.Controls.Validation

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels
Public Class SelectFooterComponentWindowViewModel
    Inherits NotifyPropertyChangedBase

    Private WithEvents _application As Microsoft.Office.Interop.PowerPoint.Application

    Private ReadOnly _targetFooterTextBoxViewModelBase As TextBoxViewModelWithValidationBase

    ''' <summary>
    ''' Character index into the target text where the variable is inserted; it must lie between 0
    ''' and the text's length at link time, or String.Insert throws.
    ''' </summary>
    Private ReadOnly _targetTextBoxCursorPosition As Integer
    Private WithEvents _presentation As Microsoft.Office.Interop.PowerPoint.Presentation


    Public ReadOnly Property WindowTitle As String

    Private _selectedShape As Microsoft.Office.Interop.PowerPoint.Shape
    Public Property SelectedShape As Microsoft.Office.Interop.PowerPoint.Shape
        Get
            Return _selectedShape
        End Get

        Private Set(value As Microsoft.Office.Interop.PowerPoint.Shape)
            _selectedShape = value
            NotifyPropertiesChanged(NameOf(SelectedShape))
        End Set
    End Property

    Private _footerShapeName As String
    ''' <summary>
    ''' The setter is public, so the name can be edited from outside; whatever it holds at link time
    ''' becomes the footer component's name.
    ''' </summary>
    Public Property FooterShapeName As String
        Get
            Return _footerShapeName
        End Get
        Set(value As String)
            _footerShapeName = value
            NotifyPropertiesChanged(NameOf(FooterShapeName))

        End Set
    End Property

    Private _errorMessage As String = String.Empty
    Public Property ErrorMessage As String
        Get
            Return _errorMessage
        End Get
        Set(value As String)
            _errorMessage = value
            NotifyPropertiesChanged(NameOf(ErrorMessage))
        End Set
    End Property

    ''' <summary>
    ''' The command parameter must be the window itself, which LinkShape closes.
    ''' </summary>
    Public Property LinkCommand As ICommand = New ActionCommand(Sub(o As Object) LinkShape(DirectCast(o, System.Windows.Window)), True, "Link shape")

    Public Sub New(application As Microsoft.Office.Interop.PowerPoint.Application,
                   targetFooterTextBoxViewModelBase As TextBoxViewModelWithValidationBase,
                   targetTextBoxCursorPosition As Integer,
                   windowTitle As String)
        _application = application
        _targetFooterTextBoxViewModelBase = targetFooterTextBoxViewModelBase
        _targetTextBoxCursorPosition = targetTextBoxCursorPosition
        _WindowTitle = windowTitle
        ' A selected slide must belong to the presentation captured here to pass
        ' CheckSelectionIsSingleAppropriateShape.
        _presentation = application.TryGetActivePresentation()
        Dim selection As Microsoft.Office.Interop.PowerPoint.Selection = _application.TryGetActiveWindow()?.Selection
        UpdateSelectedShape(selection)
    End Sub

    Private Sub UpdateSelectedShape(selection As Microsoft.Office.Interop.PowerPoint.Selection)
        ' State is reset first so a failed check never leaves a shape from an earlier selection in
        ' place.
        SelectedShape = Nothing
        FooterShapeName = String.Empty
        ErrorMessage = Nothing
        Dim checkResult = CheckSelectionIsSingleAppropriateShape(selection)
        If checkResult.Item1 = False Then
            ErrorMessage = checkResult.Item2
            Return
        End If
        ' Reached only after the check has confirmed exactly one shape, so Single cannot throw
        ' here.
        Dim shape = selection.SaferShapes().Single()
        SelectedShape = shape
        ' A shape that is already a footer component keeps its stored footer name; any other shape
        ' is offered under its PowerPoint name.
        FooterShapeName = If(
            AdminLevelEdition.Components.Helpers.FooterComponent.IsFooterComponent(SelectedShape),
            New AdminLevelEdition.Components.Helpers.FooterComponent(SelectedShape).FooterName,
            SelectedShape.Name
        )
    End Sub

    ''' <summary>
    ''' The first failing check decides the result, so a table on slide 2 is reported as not being
    ''' on the title slide. The first three failures return an empty message and show no error text.
    ''' </summary>
    Private Function CheckSelectionIsSingleAppropriateShape(selection As Microsoft.Office.Interop.PowerPoint.Selection) As (IsValid As Boolean, ErrorMessage As String)
        Dim slides As IList(Of Microsoft.Office.Interop.PowerPoint.Slide) = selection.SaferSlides()
        If slides.Count <> 1 Then
            Return (False, String.Empty)
        End If

        Dim slide As Microsoft.Office.Interop.PowerPoint.Slide = slides.Single()

        If slide.TryGetParentPresentation() IsNot _presentation Then
            Return (False, String.Empty)
        End If

        Dim shapes As IList(Of Microsoft.Office.Interop.PowerPoint.Shape) = selection.SaferShapes()
        If shapes.Count <> 1 Then
            Return (False, String.Empty)
        End If

        If slide.SlideIndex <> 1 Then
            Return (False, FooterOptions.SelectFooterComponentWindow.FootersMustBeOnTitleSlide)
        End If

        Dim shape As Microsoft.Office.Interop.PowerPoint.Shape = shapes.Single()
        If shape.IsTable() Then
            Return (False, FooterOptions.SelectFooterComponentWindow.FootersCannotBeTables)
        ElseIf shape.IsGroupShape() Then
            Return (False, FooterOptions.SelectFooterComponentWindow.FootersCannotBeGroupedShapes)
        ElseIf shape.HasTextFrame.ToBoolean() = False Then
            Return (False, FooterOptions.SelectFooterComponentWindow.FootersMustBeTextShapes)
        Else
            Return (True, String.Empty)
        End If
    End Function

    ''' <summary>
    ''' The window closes before linking, so it goes away even when no shape was selected and
    ''' nothing is inserted.
    ''' </summary>
    Private Sub LinkShape(window As System.Windows.Window)

        window.Close()

        Dim footerComponent As AdminLevelEdition.Components.Helpers.FooterComponent = GetSelectedShapeAsFooterComponent()

        If footerComponent Is Nothing Then
            Return
        End If

        Dim text As String = _targetFooterTextBoxViewModelBase.Text

        ' For example, text "AB" with cursor position 1 becomes "A", then the variable, then "B";
        ' the result is written back through Text.
        text = text.Insert(_targetTextBoxCursorPosition, footerComponent.TextVariable)

        _targetFooterTextBoxViewModelBase.Text = text

    End Sub

    Private Function GetSelectedShapeAsFooterComponent() As AdminLevelEdition.Components.Helpers.FooterComponent
        If SelectedShape Is Nothing Then
            Return Nothing
        End If

        ' Each link builds a new FooterComponent whose name comes from FooterShapeName rather than
        ' from the shape.
        Dim footerComponent As New AdminLevelEdition.Components.Helpers.FooterComponent(SelectedShape) With {.FooterName = FooterShapeName}

        Return footerComponent
    End Function

End Class
End Namespace
