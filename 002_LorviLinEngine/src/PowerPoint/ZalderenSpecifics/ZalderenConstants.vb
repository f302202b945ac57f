' Holds fixed strings for this client: a client code and a master name.
Namespace PowerPoint.ZalderenSpecifics
    Public Class ZalderenConstants
        Public Const ClientCode As String = "Art02657"
        Friend Const MasterName As String = "ZALDEREN PPT THEME"
    End Class
End Namespace
