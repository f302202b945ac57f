' Combines focusing a location with a set of overlay focusers: Show focuses the location and then
' shows each overlay in order, while Hide only hides the overlays and leaves the focus where it
' is.
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations

Namespace PowerpointToolbox.SlideCheck.Focusers
Friend Class Focuser
    Implements IFocuser

    Private ReadOnly _overlays As List(Of IFocuser)
    Private ReadOnly _location As ILocation

    Public Sub New(location As ILocation, ParamArray overlays() As IFocuser)
        _location = location
        _overlays = overlays.ToList()
    End Sub

    Public Sub Hide() Implements IFocuser.Hide
        _overlays.ForEach(Sub(overlay) overlay.Hide())
    End Sub

    Public Sub Show() Implements IFocuser.Show
        _location.Focus()

        _overlays.ForEach(Sub(overlay) overlay.Show())
    End Sub
End Class
End Namespace
