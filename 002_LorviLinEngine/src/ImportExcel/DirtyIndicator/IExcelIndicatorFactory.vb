Imports System.Windows.Forms
Namespace ImportExcel.DirtyIndicator

    ''' <summary>
    ''' Builds indicators bound to the active worksheet and shows the closing and saving error
    ''' dialogs.
    ''' </summary>
    Public Interface IExcelIndicatorFactory

        ''' <summary> Instantiates an IExcelIndicator on the specified object, bound to active worksheet changes </summary>
        Function Build(activeSheet As Object) As IExcelIndicator

        ''' <summary>
        ''' Returns the DialogResult so the caller can act on the button the user picked.
        ''' </summary>
        Function ShowClosingErrorMessage() As DialogResult

        Function ShowSavingErrorMessage() As DialogResult

    End Interface

End Namespace
