' Serializes a request to XML and encrypts it with the shared StringEncryption helper using
' TripleDES.
Imports Tools.Licensing

Namespace Tools.Licensing
    Public Class RequestEncoding
        Public Shared Function EncodeRequest(request As ObjRequest) As String
            Return StringEncryption(Of System.Security.Cryptography.TripleDESCryptoServiceProvider).Encrypt(request.ToXml())
        End Function
    End Class
End Namespace
