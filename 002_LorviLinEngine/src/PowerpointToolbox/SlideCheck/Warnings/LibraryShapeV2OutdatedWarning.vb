' Marks a shape inserted from the library as outdated against its cached stored version. The base
' warning receives the location and a version-specific fixer that works from the same cache entry
' and popup displayer. This class only overrides the texts shown to the user, using the stored
' item's name and the shape's edition date.
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Fixers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup

Namespace PowerpointToolbox.SlideCheck.Warnings

    Friend Class LibraryShapeV2OutdatedWarning
        Inherits LibraryShapeOutdatedWarning

        Public Sub New(ByVal location As IShapeLocation, ByVal cachedShape As ICache(Of IStoredItem), ByVal attachedWindowPopupDisplayer As AttachedPopupWindowDisplayer)
            MyBase.New(location, New LibraryShapeV2OutdatedFixer(location, cachedShape, attachedWindowPopupDisplayer))

            ' StoredItem is read once here, so Context and ExtendedContext use the item the cache
            ' held at construction.
            Me._storedShape = cachedShape.StoredItem
        End Sub

        Private ReadOnly _storedShape As IStoredItem

        Public Overrides ReadOnly Property Context As String
            Get
                Return Me._storedShape.Name
            End Get
        End Property

        Public Overrides ReadOnly Property ExtendedContext As String
            Get
                Dim shape = Me.Location.Shape
                Dim formattedEditionDate = shape.EditionInfo.EditionDate.ToLocalDisplayableTime()
                Return String.Format(Language.Messages.PowerPoint.SlideCheck.ExtendedContext.LibraryShapeOutdated, Me._storedShape.Name, formattedEditionDate)
            End Get
        End Property
    End Class
End Namespace
