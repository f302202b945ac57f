#Region "Imports"

Imports Microsoft.Office

#End Region

Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu.UndoPasteStrategy
''' <summary>
''' Captures a text frame's anchors, margins and orientation at construction, and keeps the frame
''' itself. The values can then be written back after a paste is undone.
''' </summary>
Public Class TextFrameInfo

    Private ReadOnly _verticalAncor As Core.MsoVerticalAnchor
    Private ReadOnly _orientation As Core.MsoTextOrientation
    Private ReadOnly _marginRight As Single
    Private ReadOnly _marginLeft As Single
    Private ReadOnly _marginBottom As Single
    Private ReadOnly _horizontalAnchor As Core.MsoHorizontalAnchor
    Private ReadOnly _marginTop As Single
    Public Property TextFrame As Microsoft.Office.Interop.PowerPoint.TextFrame

#Region "Constructor"

    ''' <summary>
    ''' Builds a TextFrameInfo instance
    ''' </summary>
    ''' <param name="textFrame">The instance from which the TextFrameInfo Instance will be built</param>
    Public Sub New(textFrame As Microsoft.Office.Interop.PowerPoint.TextFrame)
        _marginTop = textFrame.MarginTop
        _verticalAncor = textFrame.VerticalAnchor
        _horizontalAnchor = textFrame.HorizontalAnchor
        _marginBottom = textFrame.MarginBottom
        _marginLeft = textFrame.MarginLeft
        _marginRight = textFrame.MarginRight
        _orientation = textFrame.Orientation
        Me.TextFrame = textFrame
    End Sub

#End Region

    ''' <summary>
    ''' Pastes the saved text frame properties on the destination text frame
    ''' </summary>
    ''' <param name="text">The text frame on which the new properties will be applied</param>
    Public Sub CopyPropertiesTo(text As Microsoft.Office.Interop.PowerPoint.TextFrame)
        ' Writes the values captured at construction. Changes made to the source frame after that
        ' are not reflected.
        text.HorizontalAnchor = _horizontalAnchor
        text.VerticalAnchor = _verticalAncor
        text.MarginTop = _marginTop
        text.MarginBottom = _marginBottom
        text.MarginLeft = _marginLeft
        text.MarginRight = _marginRight
        text.Orientation = _orientation
    End Sub

End Class
End Namespace
