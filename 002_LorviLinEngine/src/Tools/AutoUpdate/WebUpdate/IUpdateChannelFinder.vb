' Picks the default update channel.
Namespace Tools.AutoUpdate.WebUpdate
Public Interface IUpdateChannelFinder
    Function GetDefaultUpdateChannel() As UpdateChannel
End Interface
End Namespace
