' Turns a certificate string into a display name, a sort order and an enabled flag. Two known
' certificate values get fixed names with orders 1 and 2, and the second is disabled.
Namespace IntegratorTools.ViewModels
    Public Class Setup
        Public ReadOnly Property IsEnabled As Boolean
        Public ReadOnly Property Name As String
        Public ReadOnly Property Certificate As String
        Public ReadOnly Property Order As Integer

        Public Sub New(certificate As String)
            ' The comparison ignores case, so upper-case and lower-case forms of a value match the
            ' same branch.
            If String.Equals(certificate, "AF9AD9F32C3FE0227E0DDFBFD36E7C7F5AAF321A", StringComparison.InvariantCultureIgnoreCase) Then
                _Name = "v1 (use this if in doubt)"
                _Order = 1
                _IsEnabled = True
            ElseIf String.Equals(certificate, "17F5438CA47549AE75935C776A23493142344089", StringComparison.InvariantCultureIgnoreCase) Then
                _Name = "v2"
                _Order = 2
                _IsEnabled = False
            Else
                ' An unknown certificate is shown under its own string, sorts after both known
                ' ones and stays enabled.
                _Name = certificate
                _Order = 3
                _IsEnabled = True
            End If
            _Certificate = certificate
        End Sub
    End Class
End Namespace
