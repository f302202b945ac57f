Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace Tools.Extensions
    Public Module PptPresentationExtension
        ''' <summary>
        ''' True when the presentation cannot be edited: opened read-only or marked final.
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Function IsProtected(presentation As Presentation) As Boolean
            Return presentation.ReadOnly = MsoTriState.msoTrue OrElse presentation.Final
        End Function

        ''' <summary>
        ''' The bounds of the presentation's first window on the screen, in WPF units.
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Function GetWindowRectangle(presentation As Presentation) As RectangleF
            Return WindowPosition.GetRectangle(New ManagedWindow(New IntPtr(presentation.Windows(1).HWND)))
        End Function

        ''' <summary>
        ''' The slide in the presentation's first window, in WPF units: on the screen, or from the
        ''' window's top left corner when relativeToWindow.
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Function GetSlidePaneRectangle(presentation As Presentation, Optional relativeToWindow As Boolean = False) As RectangleF
            Dim window = presentation.Windows(1)
            Dim left = window.PointsToScreenPixelsX(0) / WindowPosition.XScaling
            Dim top = window.PointsToScreenPixelsY(0) / WindowPosition.YScaling
            Dim right = window.PointsToScreenPixelsX(presentation.PageSetup.SlideWidth) / WindowPosition.XScaling
            Dim bottom = window.PointsToScreenPixelsY(presentation.PageSetup.SlideHeight) / WindowPosition.YScaling
            If relativeToWindow Then
                Dim bounds = presentation.GetWindowRectangle()
                left -= bounds.Left
                right -= bounds.Left
                top -= bounds.Top
                bottom -= bounds.Top
            End If
            Return New RectangleF(left, top, right - left, bottom - top)
        End Function

        <Runtime.CompilerServices.Extension()>
        Public Function SlideList(presentation As Presentation) As List(Of Slide)
            Return presentation.Slides.Cast(Of Slide)().ToList()
        End Function

        <Runtime.CompilerServices.Extension()>
        Public Function DesignsList(presentation As Presentation) As List(Of Design)
            Return presentation.Designs.Cast(Of Design)().ToList()
        End Function

        <Runtime.CompilerServices.Extension()>
        Public Function HasSlides(presentation As Presentation) As Boolean
            Return presentation.Slides.Count > 0
        End Function

        ''' <summary>
        ''' True for a presentation opened without a window.
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Function IsWindowless(presentation As Presentation) As Boolean
            Return presentation.Windows.Count = 0
        End Function

        ''' <summary>
        ''' The presentation's first window, or Nothing when it has none.
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Function TryGetActiveWindow(presentation As Presentation) As DocumentWindow
            Return If(presentation.IsWindowless(), Nothing, presentation.Windows(1))
        End Function

        ''' <summary>
        ''' Closes the presentation and drops its unsaved changes.
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Sub CloseWithoutSaving(presentation As Presentation)
            presentation.Saved = MsoTriState.msoTrue
            presentation.Close()
        End Sub
        ''' <summary>
        ''' Closes the presentation and lets go of it.
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Sub CloseAndRelease(presentation As Presentation)
            presentation.Close()
            If Runtime.InteropServices.Marshal.IsComObject(presentation) Then Runtime.InteropServices.Marshal.ReleaseComObject(presentation)
        End Sub
        ''' <summary>
        ''' True when PowerPoint 2016 or later holds the presentation in its read-only mode (opened
        ''' read-only or marked final), where nothing can be edited.
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Function CannotBeEditedIn2016(presentation As Presentation) As Boolean
            Return CInt(Val(presentation.Application.Version)) >= OfficeVersionHelper.EOfficeVersion.Office2016 AndAlso presentation.IsProtected()
        End Function
    End Module
End Namespace
