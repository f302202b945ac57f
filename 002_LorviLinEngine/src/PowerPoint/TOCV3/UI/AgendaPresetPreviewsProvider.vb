' Reads the PNG preview images of a named agenda preset from a folder beside the configured TOC
' algorithms directory and returns each file's raw bytes, in the order the directory listing
' gives.
Namespace PowerPoint.TOCV3.UI
    Public Class AgendaPresetPreviewsProvider

        Private Const PreviewFolderNameFormat As String = "{0} images"

        Public Shared Function GetPreviewsForPreset(presetName As String) As List(Of Byte())
            Dim agendaDesignFolderPath = Common.Config.FileSystem.PowerPointTocAlgorithms
            ' For a preset named "Classic" the folder is "Classic images". GetFiles throws if that
            ' folder is missing.
            Dim agendaPresetFolderPath = IO.Path.Combine(agendaDesignFolderPath, String.Format(PreviewFolderNameFormat, presetName))
            Dim previewsPngPaths = IO.Directory.GetFiles(agendaPresetFolderPath, "*.png")
            Dim PreviewBytes = previewsPngPaths _
                .Select(Function(p) IO.Path.GetFullPath(p)) _
                .Select(Function(p) IO.File.ReadAllBytes(p)) _
                .ToList()

            Return PreviewBytes

        End Function

    End Class
End Namespace
