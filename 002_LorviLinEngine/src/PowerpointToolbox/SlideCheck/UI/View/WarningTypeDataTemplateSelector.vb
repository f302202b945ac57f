' Chooses the DataTemplate that renders each warning row. Warnings whose model implements
' IGroupedWarning get GroupedWarningTemplate, and every other WarningViewModel gets
' OtherWarningTemplate.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.UI.ViewModel
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings.FontStyleWarnings

Namespace PowerpointToolbox.SlideCheck.UI.View
    Public Class WarningTypeDataTemplateSelector
        Inherits DataTemplateSelector

        Public Property GroupedWarningTemplate As DataTemplate

        Public Property OtherWarningTemplate As DataTemplate

        Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
            Dim viewModel = TryCast(item, WarningViewModel)
            ' An item that is not a WarningViewModel is tolerated only in design mode, where it
            ' falls back to OtherWarningTemplate. At run time it raises a plain Exception.
            If viewModel Is Nothing Then
                If DesignerProperties.GetIsInDesignMode(container) Then
                    Return OtherWarningTemplate
                Else
                    Throw New Exception()
                End If
            End If

            ' The test is on the runtime type of the wrapped model warning, not on the view model
            ' itself.
            If IsGroupedWarning(viewModel.Warning) Then
                Return GroupedWarningTemplate
            Else
                Return OtherWarningTemplate
            End If
        End Function

        Private Shared Function IsGroupedWarning(warning As IWarning(Of ILocation)) As Boolean
            Return TypeOf warning Is IGroupedWarning
        End Function

    End Class
End Namespace
