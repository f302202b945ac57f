' Picks the drop-down template by item type: slides-view containers get SlidesViewTemplate, and
' every other non-null item gets SourcesViewTemplate.
Imports System.Windows
Imports System.Windows.Controls
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.UpdatePage.SlidesView

Namespace ExcelExport.ExcelLinkManager.UpdatePage
    Public Class ViewFilterDropDownTemplateSelector
        Inherits DataTemplateSelector

        Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
            ' A null item gets no template at all rather than the sources one.
            If item Is Nothing Then Return Nothing
            Return If(TypeOf item Is SlidesViewLinksViewModelContainer, SlidesViewTemplate, SourcesViewTemplate)
        End Function

        Public Property SlidesViewTemplate As DataTemplate

        Public Property SourcesViewTemplate As DataTemplate

    End Class
End Namespace
