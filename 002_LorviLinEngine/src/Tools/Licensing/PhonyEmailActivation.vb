' Builds an activation address by joining the OS user name and the configured phony email domain
' with @. IsEnabled reports whether that domain is set.
Imports LorviLin.Common.Logging

Namespace Tools.Licensing
    Public Class PhonyEmailActivation
        Implements IPhonyEmailActivation

        Public Function IsEnabled() As Boolean Implements IPhonyEmailActivation.IsEnabled
            Return Not String.IsNullOrEmpty(Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance.PhonyEmailDomain)
        End Function

        Public Function TryGetActivationEmail() As String Implements IPhonyEmailActivation.TryGetActivationEmail
            Try
                Dim osUser As String = UserInfo.GetDomainAndUser().Item2
                ' A blank user name is turned into an exception so it takes the catch path.
                ' Callers then get Nothing and a log entry instead of an address with nothing
                ' before the @.
                If String.IsNullOrWhiteSpace(osUser) Then Throw New System.IO.InvalidDataException("OS User is empty")
                Return $"{osUser}@{Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance.PhonyEmailDomain}"
            Catch ex As Exception
                Log.Error("Could not determine OS User", ex)
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
