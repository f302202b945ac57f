Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.ImportExcel.HideTextExports

Namespace ImportExcel.OfficeObjectsWrappers
    ''' <summary>
    ''' A text hyperlink of a presentation with what identifies it (HypID): the export ID it
    ''' carries, its presentation and the text or shape it sits on.
    ''' </summary>
    Public Class PptHyperlinkWrapper
        Public ReadOnly Property Hyperlink As Hyperlink
        Public ReadOnly Property HypID As HyperlinkID

        Public Sub New(hyperlink As Hyperlink, hypID As HyperlinkID)
            Me.Hyperlink = hyperlink
            Me.HypID = hypID
        End Sub

        ''' <summary>The hyperlinks of the selected text, or of the text of the selected shapes.</summary>
        Public Shared Function GetSelectedHyperlinks(selection As Selection) As IEnumerable(Of PptHyperlinkWrapper)
            Dim presentation As Presentation = Nothing
            Select Case selection.Type
                Case PpSelectionType.ppSelectionText
                    presentation = PresentationOf(selection.TextRange)
                    Return HyperlinksInRange(selection.TextRange, New PresentationWrapper(presentation))
                Case PpSelectionType.ppSelectionShapes
                    Dim result As New List(Of PptHyperlinkWrapper)
                    For Each shape As Shape In selection.ShapeRange
                        presentation = If(presentation, PresentationOf(shape))
                        result.AddRange(HyperlinksInShape(shape, SlideIndexOf(shape), New PresentationWrapper(presentation)))
                    Next
                    Return result
                Case Else
                    Return Enumerable.Empty(Of PptHyperlinkWrapper)()
            End Select
        End Function

        Public Shared Function HyperlinksInShape(shape As Shape, slideIndex As Integer, presentation As PresentationWrapper) As IEnumerable(Of PptHyperlinkWrapper)
            If shape.HasTextFrame <> Microsoft.Office.Core.MsoTriState.msoTrue Then Return Enumerable.Empty(Of PptHyperlinkWrapper)()
            Return HyperlinksInRange(shape.TextFrame.TextRange, presentation)
        End Function

        ''' <summary>The hyperlinks set on runs of the text, in order, each once.</summary>
        Public Shared Function HyperlinksInRange(textRange As TextRange, presentation As PresentationWrapper) As IEnumerable(Of PptHyperlinkWrapper)
            Dim result As New List(Of PptHyperlinkWrapper)
            For Each run As TextRange In textRange.Runs()
                Dim hyperlink = run.ActionSettings(PpMouseActivation.ppMouseClick).Hyperlink
                If String.IsNullOrEmpty(hyperlink.Address) AndAlso String.IsNullOrEmpty(hyperlink.SubAddress) Then Continue For
                If result.Any(Function(known) known.Hyperlink Is hyperlink) Then Continue For
                result.Add(New PptHyperlinkWrapper(hyperlink, New HyperlinkID(hyperlink.ScreenTip, presentation, run)))
            Next
            Return result
        End Function

        Private Shared Function PresentationOf(item As Object) As Presentation
            Dim current = item
            While current IsNot Nothing AndAlso Not TypeOf current Is Presentation
                current = CallByName(current, "Parent", CallType.Get)
            End While
            Return CType(current, Presentation)
        End Function

        Private Shared Function SlideIndexOf(item As Object) As Integer
            Dim current = item
            While current IsNot Nothing AndAlso Not TypeOf current Is Slide AndAlso Not TypeOf current Is Presentation
                current = CallByName(current, "Parent", CallType.Get)
            End While
            Dim slide = TryCast(current, Slide)
            Return If(slide Is Nothing, 0, slide.SlideIndex)
        End Function

        ''' <summary>
        ''' What tells a LorviLin hyperlink apart: the export ID (its screen tip without the
        ''' marker), the presentation, and the text range or shape it sits on, whose slide gives
        ''' SlideIndex.
        ''' </summary>
        Public Class HyperlinkID
            Public ReadOnly Property ID As String
            Public ReadOnly Property Presentation As PresentationWrapper
            Public ReadOnly Property Owner As Object

            Public Sub New(screenTipOrId As String, presentation As PresentationWrapper, owner As Object)
                Dim text = If(screenTipOrId, "")
                If text.StartsWith(ExportedData.ExportedPowerPointHyperlink.StorageHyperlinkMarker) Then
                    text = text.Substring(ExportedData.ExportedPowerPointHyperlink.StorageHyperlinkMarker.Length)
                End If
                ID = text
                Me.Presentation = presentation
                Me.Owner = owner
            End Sub

            ''' <summary>Read from the owner each time, so it follows the slide when slides move.</summary>
            Public ReadOnly Property SlideIndex As Integer
                Get
                    Return SlideIndexOf(Owner)
                End Get
            End Property
        End Class
    End Class
End Namespace
