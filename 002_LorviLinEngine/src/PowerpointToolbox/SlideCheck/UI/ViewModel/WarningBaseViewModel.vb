Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Fixers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings

Namespace PowerpointToolbox.SlideCheck.UI.ViewModel
    ''' <summary>
    ''' A warning with its fixers: it is fixed once one of its fixers has been applied, and then
    ''' runs the actions given to OnFix.
    ''' </summary>
    Public MustInherit Class WarningBaseViewModel
        Inherits AccordeonExpanderViewModel

        Private ReadOnly _onFixActions As New List(Of Action)

        Public ReadOnly Property Warning As IWarning(Of ILocation)
        Public ReadOnly Property Fixers As List(Of FixerViewModel)

        Public Sub New(warning As IWarning(Of ILocation), invalidComObjecthandler As IInvalidComObjectHandler, allWarnings As IEnumerable(Of WarningBaseViewModel))
            MyBase.New(allWarnings)
            Me.Warning = warning
            Fixers = warning.Fixers.Select(Function(fixer) CreateFixerViewModel(fixer, invalidComObjecthandler)).ToList()
            Fixers.ForEach(Sub(fixer) fixer.FixCommand.OnFix(AddressOf UpdateFixStatus))
        End Sub

        Private Shared Function CreateFixerViewModel(fixer As IFixer, invalidComObjecthandler As IInvalidComObjectHandler) As FixerViewModel
            Dim libraryFixer = TryCast(fixer, ILibraryOutdatedFixer)
            If libraryFixer IsNot Nothing Then Return New PreviewFixerViewModel(libraryFixer, invalidComObjecthandler)
            Return New FixerViewModel(fixer, invalidComObjecthandler)
        End Function

        Public ReadOnly Property HasFixers As Boolean
            Get
                Return Fixers.Any()
            End Get
        End Property

        Public Overridable ReadOnly Property IsFixed As Boolean
            Get
                Return Fixers.Any(Function(fixer) fixer.FixCommand.HasBeenApplied)
            End Get
        End Property

        Public Overridable ReadOnly Property IsDefaultFixVisible As Boolean
            Get
                Return HasFixers
            End Get
        End Property

        Public Sub OnFix(action As Action)
            _onFixActions.Add(action)
        End Sub

        ''' <summary>
        ''' Called after a fixer of this warning (or of a sub-warning) ran.
        ''' </summary>
        Protected Sub UpdateFixStatus()
            NotifyPropertyChanged(NameOf(IsFixed))
            _onFixActions.ForEach(Sub(action) action.Invoke())
        End Sub
    End Class
End Namespace
