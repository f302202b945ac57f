' Carries a restriction kind plus the version cap that is logged for Limited.
Namespace Tools.AutoUpdate.WebUpdate

    Public Class UpdateRestrictionInformations

        Public Property VersionLimit As Version

        Public Property UpdateRestriction As UpdateRestriction

    End Class
End Namespace
