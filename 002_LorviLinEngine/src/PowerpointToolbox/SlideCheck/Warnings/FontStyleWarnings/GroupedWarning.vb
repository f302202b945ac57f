' Combines several groupable warnings from one check into a single slide-level warning. Slide,
' context, type and description come from the first sub-warning, while the focuser overlays
' rectangles on every sub-warning's location. The fixers come from a factory that receives all
' sub-warnings together with that focuser. Nothing is cached: each property read rebuilds its
' result from SubWarnings.
Imports System.Collections.Generic
Imports System.Linq
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Checkers.FontStyleCheck
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Focusers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Fixers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations

Namespace PowerpointToolbox.SlideCheck.Warnings.FontStyleWarnings

    Public Class GroupedWarning
        Implements IGroupedWarning

        Public Sub New(ByVal subWarnings As List(Of IGroupableWarning))
            Me.SubWarnings = subWarnings
        End Sub

        Public ReadOnly Property Location As SlideLocation Implements IWarning(Of SlideLocation).Location
            Get
                ' The list must not be empty, since First throws on an empty sequence; the group
                ' is placed on the slide of its first member.
                Return New SlideLocation(Me.SubWarnings.First.Location.Slide)
            End Get
        End Property

        Public ReadOnly Property Focuser As IFocuser Implements IWarning(Of SlideLocation).Focuser
            Get
                ' There is one overlay rectangle per sub-warning, so a group of three text runs
                ' highlights three areas while focusing the slide location.
                Dim highlighter = New OverlayRectanglesFocuser(Me.SubWarnings.Select(Function(warning) warning.Location).ToArray())
                Return New Focuser(Me.Location, highlighter)
            End Get
        End Property

        Public ReadOnly Property Fixers As List(Of IFixer) Implements IWarning(Of SlideLocation).Fixers
            Get
                ' A fresh focuser is built from Me.Focuser on each read of Fixers and handed to
                ' the factory along with every sub-warning.
                Return GroupFixerFactory.BuildFixerForAllSubWarnings(Me.SubWarnings, Me.Focuser)
            End Get
        End Property

        Public ReadOnly Property Context As String Implements IWarning(Of SlideLocation).Context
            Get
                Return Me.SubWarnings.First().Context
            End Get
        End Property

        Public ReadOnly Property ExtendedContext As String = String.Empty Implements IWarning(Of SlideLocation).ExtendedContext

        Public ReadOnly Property Type As String Implements IWarning(Of SlideLocation).Type
            Get
                Return Me.SubWarnings.First().Type
            End Get
        End Property

        Public ReadOnly Property Description As String Implements IWarning(Of SlideLocation).Description
            Get
                Return Me.SubWarnings.First().Description
            End Get
        End Property

        Public ReadOnly Property SubWarnings As List(Of IGroupableWarning) Implements IGroupedWarning.SubWarnings
    End Class

End Namespace
