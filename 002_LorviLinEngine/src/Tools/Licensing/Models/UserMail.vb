' Immutable pair of an email address and its origin, both set only in the constructor.
Namespace Tools.Licensing.Models
    Public Class UserMail

        Public Sub New(address As String, origin As EmailOrigin)
            _Address = address
            _Origin = origin
        End Sub

        Public ReadOnly Property Address As String

        Public ReadOnly Property Origin As EmailOrigin
    End Class
End Namespace
