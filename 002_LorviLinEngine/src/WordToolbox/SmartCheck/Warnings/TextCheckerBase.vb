' Common base for text-range checkers; adds nothing to IChecker.
Namespace WordToolbox.SmartCheck.Warnings
    Public MustInherit Class TextCheckerBase
        Inherits IChecker
    End Class
End Namespace
