' Reports library shapes whose placed copy is older than the matching item in the local library
' cache. The constructor loads a snapshot of cached items from every library root once, and each
' Check reads only that snapshot. GetWarning requires a library shape with an edition date and an
' id. It looks the cached item up by id, using the library location to choose when needed, and
' builds a warning carrying the cached item and the popup displayer when the cached copy was
' modified later. Check wraps that result in a list of zero or one warning.
#Region " Imports "

Imports System.Linq
Imports System.Collections.Generic
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.LibraryV2.Settings
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup

#End Region


Namespace PowerpointToolbox.SlideCheck.Checkers

    Friend Class LibraryShapeV2OutdatedChecker
        Implements IChecker(Of IShapeLocation)

#Region " Attributes "
        Public ReadOnly Property Name As String = "LibraryShapeV2OutdatedChecker" Implements IChecker(Of IShapeLocation).Name
        Private ReadOnly _attachedWindowPopupDisplayer As AttachedPopupWindowDisplayer
#End Region
#Region " Properties "
        Private _cachedItems As List(Of ICache(Of IStoredItem))
#End Region
#Region " Methods "
        Public Sub New(attachedWindowPopupDisplayer As AttachedPopupWindowDisplayer)

            _attachedWindowPopupDisplayer = attachedWindowPopupDisplayer
            ' The cache is read only here, so items cached after construction are not seen by
            ' Check.
            RefreshCachedShapes()

        End Sub

        Private Sub RefreshCachedShapes()

            _cachedItems = GetCachedItems()

        End Sub

        Private Shared Function GetCachedItems() As List(Of ICache(Of IStoredItem))

            Dim cachedItems As New List(Of ICache(Of IStoredItem))

            Try

                Dim localCache As ILocalCache = NinjectKernel.Get(Of ILocalCache)()
                Dim settings As ILibraryRootsController = NinjectKernel.Get(Of ILibraryRootsController)()
                Dim libraryRoots As IEnumerable(Of ILibraryRoot) = settings.GetLibraryRoots

                ' Flattens roots to their cached storage units and then to their items; items from
                ' all roots share one list, so the same id can appear more than once.
                cachedItems.AddRange(
                    libraryRoots _
                        .SelectMany(Function(libraryRoot As ILibraryRoot) localCache.GetCachedStorageUnits(libraryRoot)) _
                        .SelectMany(Function(cachedStorageUnit As ICachedStorageUnit) cachedStorageUnit.CachedItems))

            Catch ex As Exception
                ' Errors are logged rather than thrown; the returned list then holds whatever was
                ' added before the failure, possibly nothing, and lookups simply find no match.
                Log.Error($"{NameOf(LibraryShapeV2OutdatedChecker)}: Could not retrieve the items", ex)
            End Try

            Return cachedItems

        End Function

        Public Function Check(ByVal shape As IShapeLocation) As IEnumerable(Of IWarning(Of ILocation)) Implements IChecker(Of IShapeLocation).Check

            Dim warnings As New List(Of IWarning(Of ILocation))
            Dim warning As IWarning(Of IShapeLocation) = GetWarning(shape)

            If warning IsNot Nothing Then warnings.Add(warning)

            Return warnings

        End Function

        Private Function GetWarning(shapeLocation As IShapeLocation) As IWarning(Of IShapeLocation)

            Dim shape As IShapeFromSlide = shapeLocation.Shape
            If Not shape.IsLibraryShape Then Return Nothing

            Dim editionDate As Date? = shape.EditionInfo?.EditionDate
            ' Shapes without an edition date cannot be compared and are never reported.
            If editionDate Is Nothing Then Return Nothing

            Dim idInLib As String = shape.EditionInfo.Id
            If String.IsNullOrEmpty(idInLib) Then
                Log.Error($"{NameOf(LibraryShapeV2OutdatedChecker)} shape library id is null or empty")
                Return Nothing
            End If

            Dim libraryLocation As String = shape.EditionInfo.LocationInLibV2
            Dim cachedShape As ICache(Of IStoredItem) = GetCorrespondingCachedShape(idInLib, libraryLocation)

            ' editionDate is known to be non-null here, which IsOutdated relies on when it reads
            ' .Value.
            If IsOutdated(editionDate, cachedShape) Then Return New LibraryShapeV2OutdatedWarning(shapeLocation, cachedShape, _attachedWindowPopupDisplayer)

            Return Nothing

        End Function

        Private Shared Function IsOutdated(editionDate As Date?, cachedShape As ICache(Of IStoredItem)) As Boolean

            ' A missing cached item counts as up to date; only a modification date strictly later
            ' than the shape's edition date triggers the warning.
            Return cachedShape IsNot Nothing AndAlso cachedShape.StoredItem.LastModificationDate > editionDate.Value

        End Function

        Private Function GetCorrespondingCachedShape(idInLib As String, libraryLocation As String) As ICache(Of IStoredItem)

            Dim cachedShapes As ICache(Of IStoredItem)() = _cachedItems.Where(Function(cachedShape As ICache(Of IStoredItem)) cachedShape.StoredItem.Id = idInLib).ToArray

            ' A single id match is accepted without checking the library location.
            If cachedShapes.Count = 1 Then Return cachedShapes.Single

            ' With zero or several id matches, the location decides: no path match gives Nothing,
            ' while two items with the same path make SingleOrDefault throw
            ' InvalidOperationException, which is not caught here.
            Dim selectedCachedShape As ICache(Of IStoredItem) = cachedShapes.SingleOrDefault(Function(cachedShape As ICache(Of IStoredItem)) cachedShape.CachedStorageUnit.DistantPath.PathAsString = libraryLocation)

            If selectedCachedShape Is Nothing Then Log.Error($"{NameOf(LibraryShapeV2OutdatedChecker)}: Could not find original library shape location")

            Return selectedCachedShape

        End Function

#End Region

    End Class

End Namespace
