' Returns the update channel stored in the effective account settings instance; WebUpdateFinder
' treats UpdateChannel.None from here as a reason to skip the check.
Namespace Tools.AutoUpdate.WebUpdate

    Public Class UpdateChannelFinder
        Implements IUpdateChannelFinder

        Public Function GetDefaultUpdateChannel() As UpdateChannel Implements IUpdateChannelFinder.GetDefaultUpdateChannel
            Dim settings = Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance
            Return settings.UpdateChannel
        End Function
    End Class
End Namespace
