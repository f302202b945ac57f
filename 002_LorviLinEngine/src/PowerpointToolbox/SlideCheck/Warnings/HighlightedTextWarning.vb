' Flags highlighted text at a given text location and carries a single fixer for that location.
' Type and description come from localized messages, and the context string is passed in by the
' caller. The focuser overlays a rectangle on the text while focusing its location.
Imports System.Collections.Generic
Imports LorviLin.Common
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Focusers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Fixers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations

Namespace PowerpointToolbox.SlideCheck.Warnings
    Friend Class HighlightedTextWarning
        Implements IWarning(Of ITextLocation)

        Public Sub New(ByVal textLocation As ITextLocation, ByVal context As String)
            Me.Location = textLocation
            Me.Context = context
            ' The fixer list is created once and holds exactly one fixer, built for the same
            ' location the warning reports.
            Me.Fixers = New List(Of IFixer) From {New HighlightedTextFixer(textLocation)}
        End Sub

        Public ReadOnly Property Location As ITextLocation Implements IWarning(Of ITextLocation).Location

        Public ReadOnly Property Focuser As IFocuser Implements IWarning(Of ITextLocation).Focuser
            Get
                ' A new focuser is built on each read rather than stored.
                Dim highlighter = New OverlayRectanglesFocuser(Me.Location)
                Return New Focuser(Me.Location, highlighter)
            End Get
        End Property

        Public ReadOnly Property Fixers As List(Of IFixer) Implements IWarning(Of ITextLocation).Fixers

        Public ReadOnly Property Context As String Implements IWarning(Of ITextLocation).Context

        Public ReadOnly Property ExtendedContext As String Implements IWarning(Of ITextLocation).ExtendedContext

        Public ReadOnly Property Type As String = Language.Messages.PowerPoint.SlideCheck.WarningType.HighlightedText Implements IWarning(Of ITextLocation).Type

        Public ReadOnly Property Description As String = Language.Messages.PowerPoint.SlideCheck.Description.HighLightedText Implements IWarning(Of ITextLocation).Description
    End Class
End Namespace
