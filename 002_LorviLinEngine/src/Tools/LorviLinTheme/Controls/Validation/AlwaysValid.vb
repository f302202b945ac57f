' IDataValidation that accepts every value: HasErrors is always False, Validate does nothing, and
' ErrorsChanged is never raised. GetErrors builds a new empty list on each call, so a caller
' changing its copy affects no other caller.
Imports System.Collections.Generic
Imports System.ComponentModel

Namespace Tools.LorviLinTheme.Controls.Validation

    Public Class AlwaysValid
        Implements IDataValidation

        Public ReadOnly Property HasErrors As Boolean Implements IDataValidation.HasErrors
            Get
                Return False
            End Get
        End Property

        Public Function GetErrors() As IList(Of String) Implements IDataValidation.GetErrors
            Return New List(Of String)
        End Function

        Public Event ErrorsChanged As EventHandler(Of DataErrorsChangedEventArgs) Implements IDataValidation.ErrorsChanged

        Public Sub Validate(value As String) Implements IDataValidation.Validate
            ' No validation to do
        End Sub
    End Class
End Namespace
