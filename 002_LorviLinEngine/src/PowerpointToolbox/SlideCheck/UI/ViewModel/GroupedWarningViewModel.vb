' View models for a warning that groups several sub-warnings. The group model wraps each
' sub-warning in a SubWarningViewModel whose fix action is the group's UpdateFixStatus. A
' group-level fix copies the chosen fixer onto every sub-warning by matching its description. The
' group counts as fixed when the base says so or when every sub-warning is fixed.
Imports System.ComponentModel
Imports LorviLin.Common.UserInterface
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Checkers.FontStyleCheck
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings.FontStyleWarnings
Imports LorviLin.Localization

Namespace PowerpointToolbox.SlideCheck.UI.ViewModel
    Class GroupedWarningViewModel
        Inherits WarningViewModel
        Public Sub New(warning As IGroupedWarning,
                       invalidComObjecthandler As IInvalidComObjectHandler,
                       allWarnings As IEnumerable(Of WarningViewModel),
                       fixerPlaceHolder As String)
            MyBase.New(warning, invalidComObjecthandler, allWarnings)
            ' Each sub-warning is handed AddressOf UpdateFixStatus as its fix action, which ties
            ' its fixes back to this group instance.
            SubWarnings = warning.SubWarnings.Select(Function(w) New SubWarningViewModel(w, invalidComObjecthandler, fixerPlaceHolder, AddressOf UpdateFixStatus)) _
                .ToList
            Me.FixerPlaceHolder = fixerPlaceHolder
            ' This registration means that when the group is fixed, SetAppliedFixerForSubwarnings
            ' runs, so AppliedFixer must already be set by then.
            Me.OnFix(AddressOf SetAppliedFixerForSubwarnings)
        End Sub
        Public ReadOnly Property SubWarnings As List(Of SubWarningViewModel)
        Public Overrides ReadOnly Property IsFixed As Boolean
            Get
                Dim subWarningsAreFixed = Me.SubWarnings.Select(Function(sw) sw.IsFixed)
                ' Not Contains(False) means every sub-warning is fixed. An empty SubWarnings list
                ' therefore also counts as fixed.
                Return MyBase.IsFixed OrElse Not subWarningsAreFixed.Contains(False)
            End Get
        End Property

        Protected Overrides Function CanExpand() As Boolean
            ' A group with a single sub-warning has nothing extra to show, so it never expands.
            Return MyBase.CanExpand AndAlso Me.SubWarnings.Count > 1
        End Function

        Public Overrides ReadOnly Property IsDefaultFixVisible As Boolean
            Get
                Return Me.HasFixers AndAlso SubWarningsHaveSameFixers()
            End Get
        End Property

        Private Function SubWarningsHaveSameFixers() As Boolean
            ' Only fixer counts are compared, not which fixers they are. All returns True for an
            ' empty list.
            Return SubWarnings.All(Function(subWarning) _
                                       subWarning.Fixers.Count = Me.Fixers.Count)
        End Function

        Private Sub SetAppliedFixerForSubwarnings()
            Me.SubWarnings.ForEach(Sub(sw)
                                       ' Single throws InvalidOperationException unless exactly
                                       ' one fixer of the sub-warning has the applied fixer's
                                       ' description.
                                       sw.AppliedFixer = sw.Fixers.Single(Function(fixervm) fixervm.Description = AppliedFixer.Description)
                                   End Sub)
        End Sub

        Public ReadOnly Property FixerPlaceHolder As String
        Public Property AppliedFixer As FixerViewModel
    End Class

    Public Class SubWarningViewModel
        Inherits WarningBaseViewModel
        Public Sub New(warning As Warnings.IWarning(Of ILocation),
                       invalidComObjecthandler As IInvalidComObjectHandler,
                       fixerPlaceHolder As String,
                       fixActionFromParentWarning As Action)
            ' Sub-warnings are built without a list of sibling warnings, so Nothing is passed for
            ' it.
            MyBase.New(warning, invalidComObjecthandler, Nothing)
            Me.OnFix(fixActionFromParentWarning)
            Me.FixerPlaceHolder = fixerPlaceHolder
        End Sub

        Protected Overrides Function CanExpand() As Boolean
            Return False
        End Function

        Public ReadOnly Property FixerPlaceHolder As String

        Private _appliedFixer As FixerViewModel
        Public Property AppliedFixer As FixerViewModel
            Get
                Return Me._appliedFixer
            End Get
            Set(value As FixerViewModel)
                ' The property-changed notification fires only when Equals reports a different
                ' fixer, so reassigning the same one raises nothing.
                If (Not value.Equals(Me._appliedFixer)) Then
                    Me._appliedFixer = value
                    Me.NotifyPropertyChanged(NameOf(AppliedFixer))
                End If
            End Set
        End Property
    End Class
End Namespace
