Imports LorviLin.Common.Language


Namespace PowerPoint.CrossReferencing.Insertion
    ''' <summary>
    ''' User-facing error shown when the selection sits inside a hyperlink.
    ''' </summary>
    Public Class SelectionWithinHyperlinkException
        Inherits LorviLin.Common.Exceptions.ErrorMessageException

        Sub New()
            MyBase.New(Messages.CrossReferencing.SelectionIsInTheMiddleOfAHyperlinkMessage)
        End Sub
    End Class
End Namespace
