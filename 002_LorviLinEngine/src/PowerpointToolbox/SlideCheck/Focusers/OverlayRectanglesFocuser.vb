' Highlights one or more locations by drawing their rectangles in a single preview window over the
' presentation. The window lives in a shared field, so Show replaces any window already open and
' Hide closes whichever one is open.
Imports Microsoft.Office.Interop.PowerPoint

Imports LorviLin.Engine.Tools.Powerpoint
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports System.Windows

Namespace PowerpointToolbox.SlideCheck.Focusers
Friend Class OverlayRectanglesFocuser
    Implements IFocuser

    Private Shared _previewWindow As Tools.UI.WPF.MultiRectanglePreview

    Private ReadOnly _presentation As Presentation
    Private ReadOnly _locations As List(Of ILocation)

    Public Sub New(ParamArray locations As ILocation())
        _locations = locations.ToList()

        ' First throws when no locations are given, so at least one is required; every location's
        ' rectangle is drawn against this first location's presentation.
        Dim firstLocation As Adapters.PresentationAdapter = _locations.First().Presentation

        _presentation = firstLocation.Presentation
    End Sub

    Public Sub Show() Implements IFocuser.Show
        Hide()
        _previewWindow = New Tools.UI.WPF.MultiRectanglePreview()

        _previewWindow.Show(_locations.Select(Function(loc) loc.Rectangle).ToList(), _presentation, False)
    End Sub

    Public Sub Hide() Implements IFocuser.Hide
        _previewWindow?.Close()
        _previewWindow = Nothing
    End Sub
End Class
End Namespace
