' Error raised with the localized message for an invalid custom cross-reference format.
Imports LorviLin.Common.Language

Namespace PowerPoint.CrossReferencing.Insertion
    Public Class EmptyCustomFormatException
        Inherits LorviLin.Common.Exceptions.ErrorMessageException

        Sub New()
            MyBase.New(Messages.CrossReferencing.InvalidCustomFormatMessage)
        End Sub
    End Class
End Namespace
