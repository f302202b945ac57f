' A dialog for picking a footer shape that accepts only a shape on a title slide of the
' presentation passed to the constructor. The refreshButtonState override checks the current
' selection and either rejects it with a red message or enables OK and shows the shape's name.
Imports LorviLin.Common.Language

Namespace PowerpointToolbox.TOCV3.UI.Edition
<System.Reflection.Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
Public Class SelectFooterShapeForm
    Inherits SelectShapeBaseForm
    Private ReadOnly _pres As Microsoft.Office.Interop.PowerPoint.Presentation
    Private ReadOnly _tocController As TocController

    Public Sub New(shapeDescription As String, parentForm As Global.System.Windows.Forms.Form, ByVal pres As Microsoft.Office.Interop.PowerPoint.Presentation, tocController As TocController)

        MyBase.New(shapeDescription, parentForm)

        Me._pres = pres
        _tocController = tocController

        ' Cet appel est requis par le concepteur.
        InitializeComponent()
    End Sub

    Protected Overrides Sub refreshButtonState()
        Try
            If _currentlySelectedShape Is Nothing Then
                ButtonOK.Enabled = False
                tbShapeName.Text = ""
            Else
                ' The shape's parent is its slide, and the slide's parent is the presentation. The
                ' reference comparison rejects shapes from other open presentations. Clearing the
                ' selection stops a rejected shape from staying selected.
                If _currentlySelectedShape.Parent.parent IsNot Me._pres Then
                    tbShapeName.Text = Messages.PowerPoint.Toc.Footers.ShapeNotInTitleSlide
                    tbShapeName.ForeColor = Color.Red
                    _currentlySelectedShape = Nothing
                    ButtonOK.Enabled = False
                    Return
                End If
                ' Deciding whether a slide is a title slide is left to the controller's slide data
                ' layer.
                If Not _tocController.TocAlgo.CustomTocSlideDAL.IsSlideTitleSlide(_currentlySelectedShape.Parent) Then
                    tbShapeName.Text = Messages.PowerPoint.Toc.Footers.ShapeNotInTitleSlide
                    tbShapeName.ForeColor = Color.Red
                    _currentlySelectedShape = Nothing
                    ButtonOK.Enabled = False
                    Return
                End If
                ButtonOK.Enabled = True
                ' Resets the colour, because an earlier rejection may have left it red.
                tbShapeName.ForeColor = Color.Black
                tbShapeName.Text = _currentlySelectedShape.Name
            End If
        Catch
            ' If an exception is thrown while reading the shape or its parents, OK is only
            ' disabled, and the text and selection stay as they were.
            ButtonOK.Enabled = False
        End Try
    End Sub
End Class
End Namespace
