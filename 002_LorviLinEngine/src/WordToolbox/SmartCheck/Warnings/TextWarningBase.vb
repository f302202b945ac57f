Imports LorviLin.Common.Language
Imports LorviLin.Engine.WordToolbox.SmartCheck.UI

Namespace WordToolbox.SmartCheck.Warnings
    ''' <summary>
    ''' Base for warnings tied to a document range. It holds the producing checker, the range, the
    ''' status and the cached display text.
    ''' </summary>
    Public MustInherit Class TextWarningBase
        Implements IWarning

        ''' <summary>
        ''' Subclasses write this field directly, because Status is read-only and overridden.
        ''' </summary>
        Protected _Status As CheckResult
        Protected ReadOnly RangeWrapper As WordRangeWrapper
        Protected ReadOnly Checker As IChecker
        ''' <summary>
        ''' Set by ComputeCorrectText and read by the fixable subclasses when replacing the text.
        ''' </summary>
        Protected CorrectText As String

        ''' <summary>
        ''' Compute the correct text.
        ''' In case of success (if the text doesn't need to be corrected also), the method should set the field CorrectText
        ''' </summary>
        Protected MustOverride Function ComputeCorrectText() As CheckResult

        ''' <summary>
        ''' Set by the InconsistencyWarning constructor.
        ''' </summary>
        Friend Property FixParameter As Object Implements IWarning.FixParameter

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="check">Checker instance that produces the warning</param>
        ''' <param name="rng">Active document range where to place the cursor if the user wants to see the issue</param>
        Friend Sub New(check As IChecker, rng As WordRangeWrapper)
            Checker = check
            Me.RangeWrapper = rng
            ' Every warning starts as ErrorDetected, so it counts as open until Fix changes the
            ' status.
            _Status = CheckResult.ErrorDetected
        End Sub

        ''' <summary>
        ''' Stays Nothing until a subclass calls UpdateContext, so CurrentTextWithContext returns
        ''' Nothing before that.
        ''' </summary>
        Private _currentTextWithContext As String

        ''' <summary>
        ''' To be called when updating the text
        ''' </summary>
        Protected Sub UpdateContext()
            ' The context is not recomputed on read, so this must be called again whenever the
            ' range's text changes.
            _currentTextWithContext = RangeWrapper.GetContext()
        End Sub

        ''' <inheritdoc />
        Friend Sub Focus() Implements IWarning.Focus
            RangeWrapper.Focus()
        End Sub

        ''' <summary>
        ''' warning name
        ''' </summary>
        Friend Overridable ReadOnly Property Name As String Implements IWarning.Name
            Get
                ' Read from the checker on each access, so it follows the current message
                ' language.
                Return Checker.GetName()
            End Get
        End Property

        ''' <summary>
        ''' warning description
        ''' </summary>
        Friend ReadOnly Property Description As String Implements IWarning.Description
            Get
                Return Checker.GetDescription()
            End Get
        End Property

        ''' <summary>
        ''' Name of the category the warning is classified into
        ''' </summary>
        Friend MustOverride ReadOnly Property Category As String

        ''' <summary>
        ''' Text of the warning, with its context
        ''' </summary>
        Friend ReadOnly Property CurrentTextWithContext As String Implements IWarning.CurrentTextWithContext
            Get
                Return _currentTextWithContext
            End Get
        End Property

        ''' <summary>
        ''' Corrected text with its context
        ''' </summary>
        Friend MustOverride ReadOnly Property CorrectTextWithContext As String Implements IWarning.CorrectTextWithContext

        ''' <summary>
        ''' Status
        ''' </summary>
        Friend MustOverride ReadOnly Property Status As CheckResult Implements IWarning.Status

        ''' <summary>
        ''' Fix action
        ''' </summary>
        ''' <param name="fixParameters">parameters for the fixing action</param>
        Friend MustOverride Sub Fix(fixParameters As Object) Implements IWarning.Fix

        ''' <summary>
        ''' Create a view model for the current warning
        ''' </summary>
        ''' <param name="cat">The category view model the view model will belongs to</param>
        ''' <returns>The view model for the current warning</returns>
        Friend MustOverride Function CreateViewModel(cat As CategoryViewModel) As WarningViewModel

        ''' <summary>
        ''' Define the warning level (critical or not)
        ''' </summary>
        ''' <returns>The warning level</returns>
        Friend Overridable Function GetLevel() As WarningLevel Implements IWarning.GetLevel
            ' Every warning has this level unless a subclass overrides it.
            Return WarningLevel.Warning
        End Function
    End Class
End Namespace
