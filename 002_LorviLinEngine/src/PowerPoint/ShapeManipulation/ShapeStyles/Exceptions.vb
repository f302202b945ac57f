' Exceptions for selections that a style preview cannot handle. Both pass a user-facing message on
' to ErrorMessageException, and ShapeCannotBeTableException supplies its own fixed message, so
' callers can catch either one through the base type.
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language

Namespace PowerPoint.ShapeManipulation.ShapeStyles
    Public Class SelectionIsUnfitForPreviewException
        Inherits ErrorMessageException

#Region "Constructor"

        Sub New(message As String)
            MyBase.New(message)
        End Sub

#End Region
    End Class

    Public Class ShapeCannotBeTableException
        Inherits SelectionIsUnfitForPreviewException

#Region "Constructor"

        Sub New()
            MyBase.New(Messages.PowerPoint.Tombstone.ShapeCannotBeTable)
        End Sub

#End Region
    End Class
End Namespace
