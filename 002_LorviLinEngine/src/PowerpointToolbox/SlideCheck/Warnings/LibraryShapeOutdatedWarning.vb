' Base class for warnings that a library shape on a slide is outdated, tied to a shape location
' and one repair supplied by the caller. Subclasses provide Context and ExtendedContext. Type,
' Description and Focuser are shared here, and the focuser comes from the single fixer, so
' highlighting and repair act through the same object.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Fixers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations

Namespace PowerpointToolbox.SlideCheck.Warnings
    Friend MustInherit Class LibraryShapeOutdatedWarning
        Implements IWarning(Of IShapeLocation)

        Public ReadOnly Property Location As IShapeLocation Implements IWarning(Of IShapeLocation).Location

        Public ReadOnly Property Fixers As List(Of IFixer) Implements IWarning(Of IShapeLocation).Fixers

        Public ReadOnly Property Type As String = Messages.PowerPoint.SlideCheck.WarningType.LibraryShapeOutdated Implements IWarning(Of IShapeLocation).Type

        Public ReadOnly Property Description As String Implements IWarning(Of IShapeLocation).Description
            Get
                Return Messages.PowerPoint.SlideCheck.Description.LibraryItemOutdated
            End Get
        End Property

        Public MustOverride ReadOnly Property Context As String Implements IWarning(Of IShapeLocation).Context

        Public MustOverride ReadOnly Property ExtendedContext As String Implements IWarning(Of IShapeLocation).ExtendedContext

        Public ReadOnly Property Focuser As Focusers.IFocuser Implements IWarning(Of IShapeLocation).Focuser
            Get
                ' Single holds because the constructor wraps exactly one fixer; changing the
                ' list's contents afterwards makes this throw.
                Return Fixers.Single.Focuser
            End Get
        End Property

        Public Sub New(location As IShapeLocation, fixer As IFixer)
            Me.Location = location
            Fixers = New List(Of IFixer) From {
                fixer
            }
        End Sub

    End Class
End Namespace
