' Presents one warning to the view. It copies the warning's slide index, context, description and
' type at construction, and decides which fix actions to offer from the fixer list held by the
' base class.
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.UI.Commands
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings.FontStyleWarnings

Namespace PowerpointToolbox.SlideCheck.UI.ViewModel

    Public Class WarningViewModel
        Inherits WarningBaseViewModel

        Public Overloads ReadOnly Property SlideIndex As Integer
        Public Property IsLastWarning As Boolean
        Public ReadOnly Property Context As String
        Public ReadOnly Property Description As String
        Public ReadOnly WarningType As String

        Public ReadOnly Property DefaultFixToolTip As String
            Get
                ' With exactly one fixer the tooltip says plain fix. With several it names the
                ' default solution, which is the first fixer.
                Return If(Fixers.Count = 1, Common.Language.Messages.PowerPoint.SlideCheck.Fix, Common.Language.Messages.PowerPoint.SlideCheck.FixUsingDefaultSolution)
            End Get
        End Property

        Public ReadOnly Property DefaultFix As FixCommand
            Get
                ' Grouped warnings never get a default fix even when fixers exist, so DefaultFix
                ' is Nothing for them.
                Return If(HasDefaultFixer, Fixers.First().FixCommand, Nothing)
            End Get
        End Property

        Public ReadOnly Property HasDefaultFixer As Boolean
            Get
                Return Fixers.Any() AndAlso Not TypeOf Warning Is IGroupedWarning
            End Get
        End Property

        Public ReadOnly Property Expandable As Boolean
            Get
                Return CanExpand()
            End Get
        End Property

        Protected Overrides Function CanExpand() As Boolean
            ' Expansion requires fixers plus one of three cases: more than one fixer, a lone
            ' preview fixer, or a shape-alignment warning. OrElse stops at Count > 1, so Single is
            ' called only when there are not several fixers.
            Return HasFixers AndAlso (Fixers.Count > 1 OrElse TypeOf Fixers.Single() Is PreviewFixerViewModel OrElse TypeOf Warning Is IShapeAlignmentWarning)
        End Function

        Public Sub New(warning As IWarning(Of ILocation), invalidComObjecthandler As IInvalidComObjectHandler, allWarnings As IEnumerable(Of WarningViewModel))
            MyBase.New(warning, invalidComObjecthandler, allWarnings)

            ' The index is read once, so it stays fixed even if the slide later moves.
            SlideIndex = warning.Location.Slide.Index
            Context = warning.Context
            Description = warning.Description
            WarningType = warning.Type
        End Sub
    End Class

End Namespace
