' Reports a double space at one text location and offers one automatic repair for it. The
' constructor builds a single DoubleSpaceFixer from this location and the locations of all related
' warnings. Focuser is read from that fixer, so highlighting and fixing go through the same
' object.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Fixers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations

Namespace PowerpointToolbox.SlideCheck.Warnings

    Friend Class DoubleSpaceWarning
        Implements IWarning(Of ITextLocation)

        Public ReadOnly Property Location As ITextLocation Implements IWarning(Of ITextLocation).Location

        Public Sub New(location As ITextLocation, context As String, warnings As IEnumerable(Of IWarning(Of ITextLocation)))
            Me.Location = location
            Me.Context = context

            ' warnings.Select is deferred, so the fixer gets a lazy sequence of locations that
            ' reflects the warnings collection whenever it is enumerated, not a snapshot taken
            ' here.
            Fixers = New List(Of IFixer) From {New DoubleSpaceFixer(location, warnings.Select(Function(w) w.Location))}
        End Sub

        Public ReadOnly Property Fixers As List(Of IFixer) Implements IWarning(Of ITextLocation).Fixers

        Public ReadOnly Property ExtendedContext As String Implements IWarning(Of ITextLocation).ExtendedContext

        ''' <summary>
        ''' Type is read once at construction, while Description fetches its message on every
        ''' access.
        ''' </summary>
        Public ReadOnly Property Type As String = Messages.PowerPoint.SlideCheck.WarningType.DoubleSpace Implements IWarning(Of ITextLocation).Type

        Public ReadOnly Property Context As String Implements IWarning(Of ITextLocation).Context

        Public ReadOnly Property Description As String Implements IWarning(Of ITextLocation).Description
            Get
                Return Messages.PowerPoint.SlideCheck.Description.DoubleSpace
            End Get
        End Property

        Public ReadOnly Property Focuser As Focusers.IFocuser Implements IWarning(Of ITextLocation).Focuser
            Get
                ' Single works because the constructor puts exactly one fixer in the list; adding
                ' or removing entries afterwards makes this throw.
                Return Fixers.Single.Focuser
            End Get
        End Property
    End Class
End Namespace
