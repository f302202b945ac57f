Imports DocumentFormat.OpenXml.Packaging

Namespace Excel.Modeling.Clean
    ''' <summary>
    ''' The saved workbook file the clean actions work on, opened for editing, with the progress
    ''' they report and whether the user cancelled. An action that reopens the file puts the new
    ''' document back here for the next action.
    ''' </summary>
    Public Class SpreadsheetDocumentCleanWrapper
        Implements IDisposable

        Private _progress As String

        Public Property SpreadsheetDocument As SpreadsheetDocument
        Public ReadOnly Property WorkbookFullName As String
        Public Property HasBeenCanceled As Boolean

        Public Event ProgressChanged(progress As String)

        Public Sub New(workbookFullName As String)
            Me.WorkbookFullName = workbookFullName
            SpreadsheetDocument = SpreadsheetDocument.Open(workbookFullName, True)
        End Sub

        Public Property Progress As String
            Get
                Return _progress
            End Get
            Set(value As String)
                _progress = value
                RaiseEvent ProgressChanged(value)
            End Set
        End Property

        ''' <summary>Saves what the actions changed and closes the file.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            SpreadsheetDocument?.Dispose()
            SpreadsheetDocument = Nothing
        End Sub
    End Class
End Namespace
