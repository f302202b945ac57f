' Converts a previewable agenda design source into its display name, appending a localized note
' when that preset is currently in use; converting back is not supported.
Imports System.Globalization
Imports System.Windows.Data
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels

Namespace PowerPoint.TOCV3.UI.AgendaWizard
    Public Class CurrentlyUsedAgendaDesignPresetNameConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim preview = TryCast(value, PreviewableAgendaDesignSourceViewModel)
            Dim presetName = preview.Name

            If preview.IsPresetCurrentlyInUse Then
                ' The name and the note are joined with a single space: a preset named Classic
                ' becomes "Classic" followed by a space and the localized message.
                Return String.Format("{0} {1}", presetName, Messages.PowerPoint.Toc.EditAgenda.TemplateOptions.PresetUsedForThisTemplate)
            Else
                Return presetName
            End If
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotSupportedException()
        End Function
    End Class
End Namespace
