' Reports a placeholder on a slide whose text is empty, keeping its location and a context string.
' There is no automatic repair, so Fixers stays empty. Highlighting uses a focuser built around
' the location with a rectangle overlay, and Type and Description come from localized message
' resources.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Fixers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Focusers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations

Namespace PowerpointToolbox.SlideCheck.Warnings
    Friend Class EmptyPlaceholderWarning
        Implements IWarning(Of ITextLocation)

        Public ReadOnly Property Location As ITextLocation Implements IWarning(Of ITextLocation).Location

        Public ReadOnly Property Focuser As Focusers.IFocuser Implements IWarning(Of ITextLocation).Focuser
            Get
                ' A new focuser is built on each read, pairing the location with an overlay
                ' rectangle drawn over that same location only.
                Return New Focuser(
                    Location,
                    New OverlayRectanglesFocuser({Location}))
            End Get
        End Property

        ''' <summary>
        ''' The list starts empty and nothing here fills it, so callers find no repair to apply for
        ''' this warning.
        ''' </summary>
        Public ReadOnly Property Fixers As List(Of IFixer) = New List(Of IFixer) Implements IWarning(Of ITextLocation).Fixers

        Public ReadOnly Property ExtendedContext As String Implements IWarning(Of ITextLocation).ExtendedContext

        Public ReadOnly Property Type As String = Messages.PowerPoint.SlideCheck.WarningType.EmptyPlaceholder Implements IWarning(Of ITextLocation).Type

        Public ReadOnly Property Context As String Implements IWarning(Of ITextLocation).Context

        Public ReadOnly Property Description As String Implements IWarning(Of ITextLocation).Description
            Get
                Return Messages.PowerPoint.SlideCheck.Description.EmptyPlaceholder
            End Get
        End Property

        Public Sub New(location As ITextLocation, context As String)
            Me.Context = context
            Me.Location = location
        End Sub
    End Class
End Namespace
