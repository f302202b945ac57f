Imports System.Windows.Forms

Namespace PowerpointToolbox.TOCV3.UI.Edition
    ''' <summary>
    ''' A small form that waits for the user to select a shape in PowerPoint: the shape selected
    ''' alone is taken, the subclass says whether it can be confirmed (refreshButtonState), and OK
    ''' closes the form with it as SelectedShape.
    ''' </summary>
    Public Class SelectShapeBaseForm
        Inherits Form

        Protected _currentlySelectedShape As MsPowerPoint.Shape
        Protected WithEvents ButtonOK As New Button()
        Protected WithEvents ButtonCancel As New Button()
        Protected tbShapeName As New TextBox()
        Private ReadOnly _application As MsPowerPoint.Application

        ''' <summary>
        ''' Designer use only.
        ''' </summary>
        Public Sub New()
            Me.New(String.Empty, Nothing)
        End Sub

        Public Sub New(shapeDescription As String, parentForm As Form)
            Owner = parentForm
            Dim description As New Label() With {.Text = shapeDescription, .Dock = DockStyle.Top, .AutoSize = True}
            tbShapeName.ReadOnly = True
            tbShapeName.Dock = DockStyle.Top
            ButtonOK.Text = "OK"
            ButtonOK.Enabled = False
            ButtonOK.DialogResult = DialogResult.OK
            ButtonCancel.Text = Common.Language.Messages.Instance.Common.Cancel
            ButtonCancel.DialogResult = DialogResult.Cancel
            Dim buttons As New FlowLayoutPanel() With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True}
            buttons.Controls.AddRange({ButtonCancel, ButtonOK})
            Controls.AddRange({buttons, tbShapeName, description})
            AcceptButton = ButtonOK
            CancelButton = ButtonCancel
            TopMost = True

            _application = If(DesignMode OrElse Engine.PowerPoint Is Nothing, Nothing, Engine.PowerPoint.Application)
            If _application IsNot Nothing Then AddHandler _application.WindowSelectionChange, AddressOf OnSelectionChange
        End Sub

        Public ReadOnly Property SelectedShape As MsPowerPoint.Shape
            Get
                Return _currentlySelectedShape
            End Get
        End Property

        Private Sub OnSelectionChange(selection As MsPowerPoint.Selection)
            _currentlySelectedShape = Nothing
            If selection.Type = MsPowerPoint.PpSelectionType.ppSelectionShapes AndAlso selection.ShapeRange.Count = 1 Then
                _currentlySelectedShape = selection.ShapeRange(1)
            End If
            refreshButtonState()
        End Sub

        ''' <summary>
        ''' Enables OK when a shape is selected.
        ''' </summary>
        Protected Overridable Sub refreshButtonState()
            ButtonOK.Enabled = _currentlySelectedShape IsNot Nothing
            tbShapeName.Text = If(_currentlySelectedShape?.Name, "")
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso _application IsNot Nothing Then RemoveHandler _application.WindowSelectionChange, AddressOf OnSelectionChange
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
