' Error carrying the localized invalid-selection message for cross-reference insertion, built
' without arguments.
Imports LorviLin.Common.Language

Namespace PowerPoint.CrossReferencing.Insertion
    Public Class InvalidSelectionException
        Inherits LorviLin.Common.Exceptions.ErrorMessageException

        Sub New()
            MyBase.New(Messages.CrossReferencing.InvalidSelectionMessage)
        End Sub
    End Class
End Namespace
