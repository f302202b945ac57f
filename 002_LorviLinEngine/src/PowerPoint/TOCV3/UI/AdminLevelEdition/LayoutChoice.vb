' Pairs a display name with a TOC template use type; both are set by the constructor and stay
' writable afterward.
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.TocTemplateShape

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition
    Public Class LayoutChoice

        Public Sub New(displayName As String, templateUseType As TemplateUseType)
            Me.DisplayName = displayName
            TocLayoutType = templateUseType
        End Sub

        Public Property DisplayName As String
        Public Property TocLayoutType As TemplateUseType

    End Class
End Namespace
