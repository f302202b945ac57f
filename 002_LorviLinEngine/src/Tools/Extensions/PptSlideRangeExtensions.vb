Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Threading.Tasks
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace Tools.Extensions

    ''' <summary>
    ''' Extensions for SlideRange object
    ''' </summary>
    <HideModuleName>
    Public Module PptSlideRangeExtensions

        ''' <summary>
        ''' Converts the SlideRange object to a list of slides
        ''' </summary>
        ''' <param name="slides">The SlideRange</param>
        ''' <returns>The list of slides</returns>
        <Extension()>
        Public Function ToList(slides As MsPowerPoint.SlideRange) As List(Of MsPowerPoint.Slide)
            Dim list = New List(Of MsPowerPoint.Slide)()

            ' SlideRange indexing is 1-based and the list keeps range order. An empty range gives
            ' an empty list.
            For i As Integer = 1 To slides.Count
                list.Add(slides(i))
            Next

            Return list
        End Function

        ''' <summary>
        ''' Indicates whether a SlideRange is valid in the Document (ex: the selection can contain deleted slides)
        ''' </summary>
        ''' <param name="slideRange">The slide range</param>
        ''' <returns>True if valid</returns>
        <Extension()>
        Public Function IsValid(slideRange As MsPowerPoint.SlideRange) As Boolean

            If slideRange Is Nothing Then Return False

            Try
                ' Reading Count is the probe. A range holding deleted slides throws COMException
                ' here, while other exception types propagate.
                Dim c = slideRange.Count
                Return True
            Catch ex As COMException
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Copy pastes the action to slides.
        ''' </summary>
        ''' <param name="slideRange">The slide range.</param>
        ''' <param name="destinationSlides">The destination slides.</param>
        ''' <param name="destinationIndex">Index of the destination.</param>
        <Extension>
        Public Sub CopyPasteActionToSlides(slideRange As MsPowerPoint.SlideRange, destinationSlides As MsPowerPoint.Slides, destinationIndex As Integer)
            ' Copy and Paste run in the same callback, so the paste takes what this copy just put
            ' on the clipboard. The pasted range is discarded here.
            ClipboardAPI.ClipboardWrapper.CopyPasteFunction(Function()
                                                                slideRange.Copy()
                                                                Return destinationSlides.Paste(destinationIndex)
                                                            End Function)
        End Sub


        <DebuggerStepThrough>
        <Extension()>
        Public Async Function CopyPasteFunctionToSlidesAsync(slideRange As MsPowerPoint.SlideRange, destinationSlides As MsPowerPoint.Slides, destinationIndex As Integer) As Task(Of MsPowerPoint.SlideRange)

            ' Same sequence as the synchronous version, but the range pasted at destinationIndex
            ' is returned.
            Return Await ClipboardAPI.ClipboardWrapper.CopyPasteFunctionAsync(Function()
                                                                                  slideRange.Copy()
                                                                                  Return destinationSlides.Paste(destinationIndex)
                                                                              End Function)

        End Function


    End Module
End Namespace
