' Records each malformed relationship URI that the Open XML SDK reports and substitutes a
' placeholder file URI so the package can still be opened; messages accumulate until FlushErrors.
Imports System.IO.Packaging
Imports DocumentFormat.OpenXml.Packaging

Namespace Excel.Modeling.Clean

    Friend Class UriRelationshipErrorHandler : Inherits RelationshipErrorHandler

        Private ReadOnly _errors As New List(Of String)
        Public ReadOnly Property Errors As IReadOnlyList(Of String)

            Get
                Return _errors
            End Get

        End Property

        Public Overrides Function Rewrite(partUri As Uri, id As String, uri As String) As String

            _errors.Add($"{partUri}.{id} has an invalid reference: ""{uri}""")
            ' Appending the original text keeps the bad value visible in the rewritten
            ' relationship.
            Return $"file:///invalid-uri/{uri}"

        End Function

        Public Sub FlushErrors()

            _errors.Clear()

        End Sub

    End Class

End Namespace
