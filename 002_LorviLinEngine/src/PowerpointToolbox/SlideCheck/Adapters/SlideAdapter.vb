' Wraps a PowerPoint slide for the slide check and exposes its shapes, library edition info,
' index, number, title, bounds, layout, master and a preview image. Each property is computed on
' first read, mostly through OfficeDispatcher, and then cached, so later edits to the slide are
' not reflected by the same adapter. The shape list leaves out think-cell tagged shapes and
' locked-slide watermarks, and ApplyOnShapesAndSubShapes walks the visible top-level shapes
' recursively through ShapeFromSlide. Focus moves the active window to this slide, and Preview
' renders a copy of the slide on the main thread.
Imports System.Drawing
Imports System.Windows.Media.Imaging
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.Insert.Slides
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.Locker
Imports LorviLin.Engine.PowerPoint.SlideCheck
Imports LorviLin.Engine.PowerPoint.SlideCheck.Adapters.PotentiallyInvalidComObject
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.ThumbnailCreation

Namespace PowerpointToolbox.SlideCheck.Adapters
    ''' <summary>
    ''' A slide adapter
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class SlideAdapter
        Inherits PotentiallyInvalidSlideWrapper
        Implements ISlideAdapter
        ''' <summary>
        ''' Stays Nothing until Shapes is first read; after that the same adapter instances are
        ''' handed out on every read.
        ''' </summary>
        Private _shapes As List(Of IShapeFromSlide) = Nothing

        Private ReadOnly Property PresentationAdapter As IPresentationAdapter Implements ISlideAdapter.Presentation

        Public Function GetComSlide() As Microsoft.Office.Interop.PowerPoint.Slide
            ' ShapeFromSlide.Replace uses this to reach the COM slide's Shapes collection when
            ' inserting replacement shapes.
            Return Slide
        End Function

        Public Sub New(slide As Microsoft.Office.Interop.PowerPoint.Slide, presentationAdapter As IPresentationAdapter)
            MyBase.New(slide)
            Me.PresentationAdapter = presentationAdapter
        End Sub

        Private ReadOnly Property Shapes As List(Of IShapeFromSlide) Implements ISlideAdapter.Shapes
            Get
                ' Each kept COM shape is wrapped with this adapter as its slide, and the whole
                ' list is built inside one dispatched call.
                If _shapes Is Nothing Then _shapes = OfficeDispatcher.Dispatch(Function() Slide.ShapeList().Where(AddressOf CanBeChecked).Select(Function(shape) New ShapeFromSlide(shape, Me)).Cast(Of IShapeFromSlide)().ToList)
                Return _shapes
            End Get
        End Property

        Private Shared Function CanBeChecked(shape As Microsoft.Office.Interop.PowerPoint.Shape) As Boolean
            ' A shape is checkable only when it is neither think-cell tagged nor a locked-slide
            ' watermark.
            Return Not ((IsThinkCell(shape) OrElse LockedSlideWatermarker.IsLockedSlideWatermark(shape)))
        End Function

        Private Shared Function IsThinkCell(shape As Microsoft.Office.Interop.PowerPoint.Shape) As Boolean
            ' Only the presence of the tag decides the result, not its value.
            Return TagKeys.ShapesTags.IsFoundOnShape(shape, "THINKCELLSHAPEDONOTDELETE")
        End Function

        Private _isTocSlide As Boolean? = Nothing
        Private ReadOnly Property IsTocSlide As Boolean Implements ISlideAdapter.IsTocSlide
            Get
                If Not _isTocSlide.HasValue Then _isTocSlide = OfficeDispatcher.Dispatch(Function() Slide.IsAgendaSlideOrSectionOrSubsectionDivider())
                Return _isTocSlide.Value
            End Get
        End Property

        ''' <summary>
        ''' A flag is used because GetInformation may return Nothing for slides without library
        ''' info, and that result should still be cached.
        ''' </summary>
        Private _editionInfoIsLoaded As Boolean = False
        Private _editionInfo As LibrarySlideInfo = Nothing

        Private ReadOnly Property EditionInfo As LibrarySlideInfo Implements ISlideAdapter.EditionInfo
            Get
                If Not _editionInfoIsLoaded Then
                    ' The flag is set before the dispatched call, so a throw leaves Nothing cached
                    ' and the lookup is not retried.
                    _editionInfoIsLoaded = True
                    _editionInfo = OfficeDispatcher.Dispatch(Function() LibrarySlideInfo.GetInformation(Slide))
                End If

                Return _editionInfo
            End Get
        End Property

        Private _linkedSlideEditionInfoIsLoaded As Boolean = False
        Private _linkedSlideEditionInfo As LibrarySlideInfo = Nothing

        Public ReadOnly Property LinkedSlideEditionInfo As LibrarySlideInfo Implements ISlideAdapter.LinkedSlideEditionInfo
            Get
                If Not _linkedSlideEditionInfoIsLoaded Then
                    ' Follows the same load-once pattern as EditionInfo: Nothing is a valid cached
                    ' result, and a failure is not retried.
                    _linkedSlideEditionInfoIsLoaded = True
                    _linkedSlideEditionInfo = OfficeDispatcher.Dispatch(Function() LibrarySlideInfo.GetLinkedSlideInformation(Slide))
                End If

                Return _linkedSlideEditionInfo
            End Get
        End Property

        Private _index As Integer? = Nothing
        Private ReadOnly Property Index As Integer Implements ISlideAdapter.Index
            Get
                ' SlideIndex is the slide's position in the presentation and is cached, so
                ' reordering slides afterwards does not update it.
                If Not _index.HasValue Then _index = OfficeDispatcher.Dispatch(Function() Slide.SlideIndex)
                Return _index.Value
            End Get
        End Property

        Private _title As String = Nothing
        Public ReadOnly Property Title As String Implements ISlideAdapter.Title
            Get
                ' A Nothing title is not cached, so in that case the title is read again on every
                ' access.
                If _title Is Nothing Then _title = Slide.Title()
                Return _title
            End Get
        End Property

        Private _rectangle As RectangleF?
        Private ReadOnly Property Rectangle As RectangleF Implements ISlideAdapter.Rectangle
            Get
                ' The rectangle starts at the origin and takes its size from the presentation's
                ' page setup; for example, a 960 by 540 slide gives RectangleF(0, 0, 960, 540).
                If Not _rectangle.HasValue Then _rectangle = New RectangleF(0, 0, PresentationAdapter.PageSetup.SlideWidth, PresentationAdapter.PageSetup.SlideHeight)
                Return _rectangle
            End Get
        End Property

        Private _number As Integer? = Nothing
        Public ReadOnly Property Number As Integer Implements ISlideAdapter.Number
            Get
                ' SlideNumber is the displayed slide number, which can differ from Index when the
                ' presentation's first slide number is not 1.
                If Not _number.HasValue Then _number = OfficeDispatcher.Dispatch(Function() Slide.SlideNumber)
                Return _number.Value
            End Get
        End Property

        Private _customLayout As ICustomLayoutAdapter
        Public ReadOnly Property CustomLayout As ICustomLayoutAdapter Implements ISlideAdapter.CustomLayout
            Get
                ' The COM layout is fetched through the dispatcher, and the wrapper is built once
                ' and reused.
                If _customLayout Is Nothing Then _customLayout = New CustomLayoutAdapter(OfficeDispatcher.Dispatch(Function() Slide.CustomLayout), PresentationAdapter)

                Return _customLayout
            End Get
        End Property

        Private _master As IMasterAdapter
        Public ReadOnly Property Master As IMasterAdapter Implements ISlideAdapter.Master
            Get
                If _master Is Nothing Then _master = New MasterAdapter(OfficeDispatcher.Dispatch(Function() Slide.Master), PresentationAdapter)

                Return _master
            End Get
        End Property

        Private Sub Focus() Implements ISlideAdapter.Focus
            OfficeDispatcher.Dispatch(Sub()
                                          ' Without an active window the call does nothing.
                                          Dim win = Engine.PowerPoint.Application.TryGetActiveWindow()
                                          If win Is Nothing Then Return

                                          TryGoToSlide(win, Slide)
                                      End Sub
                                     )
        End Sub

        <DebuggerNonUserCode>
        Private Shared Sub TryGoToSlide(win As Microsoft.Office.Interop.PowerPoint.DocumentWindow, slide As Microsoft.Office.Interop.PowerPoint.Slide)
            ' The index is read before the Try so that the retry goes to the same slide.
            Dim previousSlideIndex = slide.SlideIndex
            Try
                win.View.GotoSlide(previousSlideIndex)
            Catch
                'For some reason, when the currently opened window is an obsolete .uplib with the LorviLin Master, and when calling LorviLin.Library.ReplaceWithTrackingMaster twice, it fails with the master appearing in the VBA project : but the error message goes to little if you set the view to normal (and unactive the Vba project window)
                ToolsPpt.ForceViewToNormalWhenInMasterOrNote(win.Presentation)
                win.View.GotoSlide(previousSlideIndex)
            End Try
        End Sub

        ''' <summary>
        ''' Apply a function on the slide's shape and sub shapes of these shapes.
        ''' </summary>
        ''' <param name="action">An action accepting the shape itself and its parent shape if it's a child shape</param>
        Public Sub ApplyOnShapesAndSubShapes(action As Action(Of IShapeFromSlide, IShapeFromSlide)) Implements ISlideAdapter.ApplyOnShapesAndSubShapes
            For Each shape As IShapeFromSlide In Shapes
                ' A hidden top-level shape is skipped together with all its sub-shapes; the
                ' visibility of sub-shapes is not checked here.
                If Not shape.Visible Then Continue For
                ' Top-level shapes get Nothing as their parent.
                shape.ApplyOnShapeAndSubShapes(action)
            Next
        End Sub

        Private _preview As BitmapImage

        Public ReadOnly Property Preview As BitmapImage Implements ISlideAdapter.Preview
            Get
                ' The preview is built on the main-thread dispatcher rather than OfficeDispatcher,
                ' and a Nothing result from a failed render is not cached, so the next read tries
                ' again.
                If _preview Is Nothing Then _preview = Engine.Instance.MainThreadDispatcher.Invoke(AddressOf GetPreview)
                Return _preview
            End Get
        End Property

        Private Function GetPreview() As BitmapImage
            Try
                ' Slide.Copy is passed as a delegate, so ImageCreator performs the copy itself and
                ' the resulting image is converted to a WPF bitmap.
                Return ImageCreator.CreateImage(AddressOf Slide.Copy, BackgroundMode.DefaultBackground).ToWpfBitmap
            Catch e As LorvilinInvalidComObjectException
                'No need to log something or handle the exception : none are thrown with copy/paste, only via Slide.Copy.
            Catch ex As Exception
                Log.[Error]("Could not get slide preview", ex)
            End Try
            ' Both catch branches fall through to here, so any failure yields Nothing instead of
            ' an exception.
            Return Nothing
        End Function
    End Class
End Namespace
