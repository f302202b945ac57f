' Reports that library slides at a location are outdated and wraps a single fixer supplied by the
' caller. Context and extended context are read from the location's slide edition information on
' every access. The focuser is delegated to the fixer, so focusing the warning behaves as the
' fixer's own focuser does.
Imports System.Collections.Generic
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Focusers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Fixers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations

Namespace PowerpointToolbox.SlideCheck.Warnings

    Friend Class LibrarySlideV2OutdatedWarning
        Implements IWarning(Of ILocation)

        Public Sub New(ByVal slidesLocation As ILocation, ByVal fixer As LibrarySlideV2OutdatedFixer)
            Me.Location = slidesLocation
            ' The list holds exactly one fixer, which the Focuser property depends on.
            Me.Fixers = New List(Of IFixer) From {fixer}
        End Sub

        Public ReadOnly Property Location As ILocation Implements IWarning(Of ILocation).Location
        Public ReadOnly Property Fixers As List(Of IFixer) Implements IWarning(Of ILocation).Fixers
        Public ReadOnly Property Type As String = Language.Messages.PowerPoint.SlideCheck.WarningType.LibrarySlidesOutdated Implements IWarning(Of ILocation).Type

        Public ReadOnly Property Context As String Implements IWarning(Of ILocation).Context
            Get
                Return Me.Location.Slide.EditionInfo.SlideName
            End Get
        End Property

        Public ReadOnly Property Description As String Implements IWarning(Of ILocation).Description
            Get
                Return Language.Messages.PowerPoint.SlideCheck.Description.LibraryItemOutdated
            End Get
        End Property

        Public ReadOnly Property ExtendedContext As String Implements IWarning(Of ILocation).ExtendedContext
            Get
                Dim formattedEditionDate = Me.Location.Slide.EditionInfo.EditionDate.ToLocalDisplayableTime()
                ' The slide index is converted to text and the edition date to local display time
                ' before both are placed into the localized message; for slide 4 the first
                ' placeholder receives "4".
                Return String.Format(Language.Messages.PowerPoint.SlideCheck.ExtendedContext.LibrarySlideOutdated, CStr(Me.Location.Slide.Index), formattedEditionDate)
            End Get
        End Property

        Public ReadOnly Property Focuser As IFocuser Implements IWarning(Of ILocation).Focuser
            Get
                ' Single requires exactly one fixer, the one added by the constructor, and throws
                ' otherwise.
                Return Me.Fixers.Single().Focuser
            End Get
        End Property

    End Class
End Namespace
