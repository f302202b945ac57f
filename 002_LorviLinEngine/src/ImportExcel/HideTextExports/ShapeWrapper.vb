' Takes hyperlinks out of a shape's text and later puts them back, keeping them meanwhile as XML
' in a shape tag whose name is the inherited Tag value. For a group shape each member is handled
' on its own; for any other shape only the shape itself is handled. RemoveLorvilinHyperlinks must
' run before RecoverLorviLinHyperlinks, because recovery only acts on shapes whose backup tag is
' present. Recovery deletes the tag after reading it, so each backup is used once. Every per-shape
' step creates its own TextRangeCleaner tied to the slide index and presentation, and recovery
' errors are grouped per shape.
Imports System.Collections.Generic
Imports System.Linq
Imports LorviLin.Engine.Tools.Extensions

Namespace ImportExcel.HideTextExports
    Public Class ShapeWrapper
        Inherits TextRangeContainerBase

#Region "Constructor(s)"

        Public Sub New(sh As Microsoft.Office.Interop.PowerPoint.Shape, slideIndex As Integer, presentation As PresentationWrapper)
            MyBase.New(sh, slideIndex, presentation)
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' The slide index comes from the shape's parent, which must be a Slide or the DirectCast
        ''' throws. A shape with no recovery errors adds nothing, so the list is empty when
        ''' everything was restored or nothing needed restoring.
        ''' </summary>
        Friend Overrides Function RecoverLorviLinHyperlinks() As List(Of IHyperlinkRecoveryError)
            Dim errors As New List(Of IHyperlinkRecoveryError)
            Dim slide As Microsoft.Office.Interop.PowerPoint.Slide = DirectCast(ParentShape.Parent, Microsoft.Office.Interop.PowerPoint.Slide)
            If ParentShape.IsGroupShape AndAlso ParentShape.GroupItems IsNot Nothing Then
                Dim groupItems As Microsoft.Office.Interop.PowerPoint.GroupShapes = ParentShape.GroupItems
                If groupItems.SaferCount() > 0 Then
                    For Each shape As Microsoft.Office.Interop.PowerPoint.Shape In ParentShape.GroupItems
                        Dim shapeErrors As List(Of SubHyperlinkRecoveryError) = RecoverLorviLinHyperlinksInShape(shape, slide.SlideIndex)
                        If shapeErrors.Any() Then
                            errors.Add(New ShapeHyperlinkRecoveryError(shape, shapeErrors))
                        End If
                    Next
                End If
            Else
                Dim shapeErrors As List(Of SubHyperlinkRecoveryError) = RecoverLorviLinHyperlinksInShape(ParentShape, slide.SlideIndex)
                If shapeErrors.Any() Then
                    errors.Add(New ShapeHyperlinkRecoveryError(ParentShape, shapeErrors))
                End If
            End If
            Return errors
        End Function

        ''' <summary>
        ''' Returns an empty list when there is no text frame, no text or no backup tag. The
        ''' tri-state checks treat any value other than msoFalse, including mixed, as present.
        ''' </summary>
        Private Function RecoverLorviLinHyperlinksInShape(shape As Microsoft.Office.Interop.PowerPoint.Shape, slideIndex As Integer) As List(Of SubHyperlinkRecoveryError)
            If shape.HasTextFrame <> Microsoft.Office.Core.MsoTriState.msoFalse Then
                Dim textFrame As Microsoft.Office.Interop.PowerPoint.TextFrame = shape.TextFrame
                If textFrame.HasText <> Microsoft.Office.Core.MsoTriState.msoFalse Then
                    If ContainsHyperlinksBackup(shape) Then
                        Dim hyperlinkBackup As ExportPrintMode.HyperlinksBackup
                        Try
                            ' A tag that fails to parse yields one error with empty strings and
                            ' returns before the delete, so the unreadable tag stays on the shape.
                            hyperlinkBackup = Tools.Serialization.SerializationHelper.FromXml(Of ExportPrintMode.HyperlinksBackup)(shape.Tags.Item(Tag))
                        Catch
                            Return New List(Of SubHyperlinkRecoveryError)({New SubHyperlinkRecoveryError("", "")})
                        End Try
                        ' Deleting before the null check means a backup that deserializes to
                        ' Nothing is still dropped from the shape, yet it is reported as an error.
                        shape.Tags.Delete(Tag)
                        If hyperlinkBackup Is Nothing Then Return New List(Of SubHyperlinkRecoveryError)({New SubHyperlinkRecoveryError("", "")})

                        Dim cleaner As New TextRangeCleaner(slideIndex, Presentation)
                        cleaner.RecoverLorvilinHyperlinks(textFrame.TextRange, hyperlinkBackup)
                        ' The errors are whatever the cleaner collected while putting the links
                        ' back into this shape's text range.
                        Return cleaner.GetSubHyperlinkRecoveryErrors()
                    End If
                End If
            End If
            Return New List(Of SubHyperlinkRecoveryError)()
        End Function

        ''' <summary>
        ''' Mirrors recovery: group members are cleaned one by one, and the group itself gets no
        ''' tag. This uses the wrapper's SlideIndex property, not the parent slide.
        ''' </summary>
        Friend Overrides Sub RemoveLorvilinHyperlinks()
            If ParentShape.IsGroupShape Then
                Dim groupItems As Microsoft.Office.Interop.PowerPoint.GroupShapes = ParentShape.GroupItems
                If ParentShape.GroupItems IsNot Nothing AndAlso groupItems.SaferCount() > 0 Then
                    For Each shape As Microsoft.Office.Interop.PowerPoint.Shape In groupItems
                        RemoveLorvilinHyperlinksInShape(shape, SlideIndex)
                    Next
                End If
            Else
                RemoveLorvilinHyperlinksInShape(ParentShape, SlideIndex)
            End If
        End Sub

        Private Sub RemoveLorvilinHyperlinksInShape(shape As Microsoft.Office.Interop.PowerPoint.Shape, sliIndex As Integer)
            If shape.HasTextFrame <> Microsoft.Office.Core.MsoTriState.msoFalse Then
                Dim textFrame As Microsoft.Office.Interop.PowerPoint.TextFrame = shape.TextFrame
                If textFrame.HasText <> Microsoft.Office.Core.MsoTriState.msoFalse Then
                    Dim cleaner As New TextRangeCleaner(sliIndex, Presentation)
                    ' The cleaner works out the backup for the whole text range. A Nothing result
                    ' means no tag is written, so a later recovery skips this shape.
                    Dim hyperlinkBackup As ExportPrintMode.HyperlinksBackup = cleaner.BackupLinksForWholeShape(shape, textFrame.TextRange)
                    If hyperlinkBackup IsNot Nothing Then
                        Dim xmlHyperlinkBackup As String = Tools.Serialization.SerializationHelper.ToXml(Of ExportPrintMode.HyperlinksBackup)(hyperlinkBackup)
                        shape.Tags.Add(Tag, xmlHyperlinkBackup)
                    End If
                End If
            End If
        End Sub

#End Region

    End Class
End Namespace
