Imports System.Runtime.CompilerServices
Imports System.Threading.Tasks
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerpointToolbox
Imports LorviLin.Engine.LibraryV2.Insert.Slides
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace Tools.Extensions
    ''' <summary>
    ''' Extensions for PowerPoint <see cref="Slide"/>: its state, title, links and copy.
    ''' </summary>
    Public Module PptSlideStateExtensions

        ''' <summary>
        ''' True when the slide locker has tagged the slide as locked.
        ''' </summary>
        <Extension>
        Public Function IsLocked(slide As Slide) As Boolean
            Return slide.Tags(TagKeys.SlideTags.Libraries.IsSlideLocked).ToBoolean()
        End Function

        <Extension>
        Public Function IsIndividualSlideFromLibrary(slide As Slide) As Boolean
            Return LibrarySlideInfo.IsIndividualSlideFromLibrary(slide, String.Empty)
        End Function

        <Extension>
        Public Function IsHidden(slide As Slide) As Boolean
            Return slide.SlideShowTransition.Hidden = MsoTriState.msoTrue
        End Function

        ''' <summary>
        ''' The index of the slide, or -1 when the slide is gone.
        ''' </summary>
        <Extension>
        Public Function TryGetIndex(slide As Slide) As Integer
            Try
                Return slide.SlideIndex
            Catch ex As Exception
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' The text of the title placeholder, trimmed; empty when the slide has no title.
        ''' </summary>
        <Extension>
        Public Function Title(slide As Slide) As String
            Try
                If slide.Shapes.HasTitle <> MsoTriState.msoTrue Then Return String.Empty
                Return slide.Shapes.Title.TextFrame.TextRange.Text.Trim()
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' The title, or the localized "untitled slide" text when the slide has none.
        ''' </summary>
        <Extension>
        Public Function TitleToDisplay(slide As Slide) As String
            Dim slideTitle = slide.Title()
            Return If(String.IsNullOrEmpty(slideTitle), LorviLin.Common.Language.ExcelCommonMessages.ExcelLinkManager.UntitledSlide, slideTitle)
        End Function

        ''' <summary>
        ''' The links of the slide that can be read: a broken link throws on its address.
        ''' </summary>
        <Extension>
        Public Iterator Function ValidHyperlinks(slide As Slide) As IEnumerable(Of Hyperlink)
            For Each hyperlink As Hyperlink In slide.Hyperlinks
                Dim isValid As Boolean
                Try
                    isValid = hyperlink.Address IsNot Nothing OrElse hyperlink.SubAddress IsNot Nothing
                Catch ex As Exception
                    isValid = False
                End Try
                If isValid Then Yield hyperlink
            Next
        End Function

        ''' <summary>
        ''' Copies the slide and pastes it into <paramref name="destinationSlides"/> at
        ''' <paramref name="destinationIndex"/>; returns the pasted range.
        ''' </summary>
        <Extension>
        Public Function CopyPasteFunctionToSlides(slide As Slide, destinationSlides As Slides, destinationIndex As Integer) As SlideRange
            Return ClipboardAPI.ClipboardWrapper.CopyPasteFunction(Function()
                                                                       slide.Copy()
                                                                       Return destinationSlides.Paste(destinationIndex)
                                                                   End Function)
        End Function

        <Extension>
        Public Async Function CopyPasteFunctionToSlidesAsync(slide As Slide, destinationSlides As Slides, destinationIndex As Integer) As Task(Of SlideRange)
            Return Await ClipboardAPI.ClipboardWrapper.CopyPasteFunctionAsync(Function()
                                                                                  slide.Copy()
                                                                                  Return destinationSlides.Paste(destinationIndex)
                                                                              End Function)
        End Function

        ''' <summary>
        ''' The comments of the slide as a list, so that they can be deleted while going through it.
        ''' </summary>
        <Extension>
        Public Function CommentList(slide As Slide) As List(Of Comment)
            Return slide.Comments.Cast(Of Comment)().ToList()
        End Function

        <Extension>
        Public Function GetTitleShapes(slide As Slide) As List(Of Shape)
            Return slide.ShapeList().Where(Function(shape) shape.IsTitlePlaceholder()).ToList()
        End Function

    End Module
End Namespace
