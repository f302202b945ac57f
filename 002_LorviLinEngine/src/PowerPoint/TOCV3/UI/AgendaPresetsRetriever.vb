' Builds one selectable preview view model for each .pptx preset file in the configured
' agenda-algorithm folder and selects the first one. The list is kept in a field so the view
' models stay in step: selecting one deselects the others, and a preview index change is applied
' to all of them.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels

Namespace PowerPoint.TOCV3.UI
    Public Class AgendaPresetsRetriever
        ''' <summary>
        ''' Both callbacks read this field, and it is replaced on every GetAgendaPresets call. View
        ''' models from an earlier call therefore act on the newest list.
        ''' </summary>
        Dim _agendaPresetViewModels As List(Of PreviewableAgendaDesignSourceViewModel)

        Public Function GetAgendaPresets(currentTocAlgorithm As PowerpointToolbox.TOCV3.TOCalgorithm) As List(Of PreviewableAgendaDesignSourceViewModel)
            Dim fof = Common.Config.FileSystem.PowerPointTocAlgorithms
            ' Only the top folder is searched. An empty folder gives an empty list with nothing
            ' selected.
            Dim agendaPresetPaths = System.IO.Directory.GetFiles(fof, "*.pptx")
            Dim agendaPresetAbsolutePaths = agendaPresetPaths.Select(Function(p) System.IO.Path.GetFullPath(p))
            _agendaPresetViewModels = agendaPresetAbsolutePaths _
                                  .Select(Function(presetFilePath) CreateAgendaPresetViewModel(presetFilePath, currentTocAlgorithm)) _
                                  .ToList()
            ' Select the first one
            Dim firstPreview = _agendaPresetViewModels.FirstOrDefault
            If firstPreview IsNot Nothing Then firstPreview.IsSelected = True

            Return _agendaPresetViewModels
        End Function

        Private Function CreateAgendaPresetViewModel(presetFilePath As String, currentTocAlgorithm As PowerpointToolbox.TOCV3.TOCalgorithm) As PreviewableAgendaDesignSourceViewModel
            Dim presetName As String = System.IO.Path.GetFileNameWithoutExtension(presetFilePath)
            ' The preset name, which is the file name without its extension, is the key for
            ' finding the preview images.
            Dim previewImagesForPreset = AgendaPresetPreviewsProvider.GetPreviewsForPreset(presetName)
            Dim previewSource As New PreviewableAgendaDesignSourceViewModel(presetFilePath, previewImagesForPreset, AddressOf SetSamePreviewIndexOnAllPresets, currentTocAlgorithm)

            AddHandler previewSource.WasJustSelected, AddressOf UnSelectAllPresetsExceptGiven
            Return previewSource
        End Function

        ''' <summary>
        ''' Unselect all the presets except the one given as parameter (sender).
        ''' </summary>
        ''' <param name="sender">The preset that should not be unselected.</param>
        Private Sub UnSelectAllPresetsExceptGiven(sender As PreviewableAgendaDesignSourceViewModel)
            ' Except uses default equality and also removes duplicates, so the sender alone stays
            ' selected.
            Dim presetsToDeselect = _agendaPresetViewModels.Except(New List(Of PreviewableAgendaDesignSourceViewModel) From {sender})
            For Each preset In presetsToDeselect
                preset.IsSelected = False
            Next
        End Sub

        Private Sub SetSamePreviewIndexOnAllPresets(index As Integer)
            _agendaPresetViewModels.ForEach(Sub(vm) vm.CurrentPreviewIndex = index)
        End Sub
    End Class
End Namespace
