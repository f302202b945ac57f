' Works out which file in one template folder serves as the template, and can convert a legacy
' .pptx into a .potx through PowerPoint. TemplatePath picks from three sources in order: the first
' .potx in the folder when dynamic, the named .potx when HasPotx holds, and otherwise the legacy
' .pptx. HasPotx is checked against the disk once and then cached. CreatePotxIfMissing depends on
' that cache, and the conversion sets it to true after saving, so later lookups resolve to the new
' .potx.
Imports System.IO
Imports Microsoft.Office.Core
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerpointToolbox.Templates
    ''' <summary>
    ''' Resolves the template file in one template folder: the first .potx for dynamic templates,
    ''' otherwise the named .potx or the legacy LorviLinTemplate.pptx.
    ''' </summary>
    Public Class TemplateFileManager
        Implements ITemplateFileManager

        Public Const PotxExtension As String = ".potx"
        Private Const OldPptxTemplateFileName As String = "LorviLinTemplate.pptx"
        Public Const ThumbnailFileName As String = "thumbnail.png"

        ''' <summary>
        ''' Stays Nothing until HasPotx is first read or set, and afterwards holds the cached
        ''' answer, so files added or removed later are not noticed.
        ''' </summary>
        Private _hasPotx As Boolean?
        Private ReadOnly _potxTemplateFileName As String

        Private ReadOnly Property IsDynamic As Boolean '====Only for Dynamic Templates===

        Public Property TemplateFolderPath As String Implements ITemplateFileManager.TemplateFolderPath

        Public ReadOnly Property TemplatePath As String Implements ITemplateFileManager.TemplatePath
            Get
                ' Example with folder T and name A.potx: when dynamic, the first .potx found is
                ' returned; if T\A.potx exists, it is returned; if only T\LorviLinTemplate.pptx
                ' exists, that path is returned; if neither exists, HasPotx is still true, so
                ' T\A.potx is returned.
                If IsDynamic Then
                    Return GetFirstPotxPath()
                ElseIf HasPotx Then
                    Return GetTemplatePath(_potxTemplateFileName)
                Else
                    Return OldPptxTemplatePath
                End If
            End Get
        End Property

        Public ReadOnly Property OldPptxTemplatePath As String Implements ITemplateFileManager.OldPptxTemplatePath
            Get
                Return GetTemplatePath(OldPptxTemplateFileName)
            End Get
        End Property

        Public Property HasPotx As Boolean Implements ITemplateFileManager.HasPotx
            Get
                If Not _hasPotx.HasValue Then
                    Dim potxTemplatePath As String = GetTemplatePath(_potxTemplateFileName)
                    ' NoFile makes the result true when neither the named .potx nor the legacy
                    ' .pptx exists, so a folder with no template counts as already having a .potx
                    ' and no conversion is attempted.
                    _hasPotx = IO.File.Exists(potxTemplatePath) OrElse NoFile()
                End If
                Return _hasPotx.Value
            End Get
            Set(value As Boolean)
                ' Overrides the cached value directly; CreatePotxFromPptx sets it after a
                ' successful save.
                _hasPotx = value
            End Set
        End Property

        Public ReadOnly Property ThumbNailPath As String Implements ITemplateFileManager.ThumbNailPath
            Get
                Return GetTemplatePath(ThumbnailFileName)
            End Get
        End Property

        Public Sub New(isDynamic As Boolean, templateFolderPath As String, potxTemplateFileName As String)
            ' Writes the backing field, because IsDynamic is a read-only auto-property.
            Me._IsDynamic = isDynamic
            Me.TemplateFolderPath = templateFolderPath
            Me._potxTemplateFileName = potxTemplateFileName
        End Sub

        Private Function NoFile() As Boolean
            Dim pptxFilePath As String = GetTemplatePath(OldPptxTemplateFileName)
            Dim potxFilePath As String = GetTemplatePath(_potxTemplateFileName)
            Return Not (IO.File.Exists(pptxFilePath) OrElse IO.File.Exists(potxFilePath))
        End Function

        Private Function GetFirstPotxPath() As String
            ' First throws InvalidOperationException when the folder holds no .potx that survives
            ' the temporary-file filter.
            Return GetPotxFiles().First().FullName
        End Function

        Public Function GetPotxFiles() As List(Of FileInfo) Implements ITemplateFileManager.GetPotxFiles
            ' Files flagged by the IsOfficeTemporaryFile extension are left out, and DirectoryInfo
            ' enumeration throws if the folder does not exist.
            Return (New DirectoryInfo(TemplateFolderPath)).EnumerateFiles($"*{PotxExtension}").
                Where(Function(f) Not f.IsOfficeTemporaryFile).ToList
        End Function

        Public Sub CreatePotxIfMissing() Implements ITemplateFileManager.CreatePotxIfMissing
            If Not HasPotx Then
                CreatePotxFromPptx()
            End If
        End Sub

        Private Sub CreatePotxFromPptx()
            ' Conversion only proceeds while the cached answer says no .potx exists, so an
            ' existing .potx is never overwritten.
            If HasPotx Then
                Throw New InvalidOperationException("The LorviLin template is already a .potx file.")
            End If

            Dim potxPath As String = GetTemplatePath(_potxTemplateFileName)

            ' When not dynamic, a false HasPotx makes TemplatePath resolve to the legacy .pptx,
            ' which is opened writable, as a titled file and without a window.
            Dim activePresentation As Microsoft.Office.Interop.PowerPoint.Presentation = Engine.PowerPoint.Application.Presentations.Open(TemplatePath, MsoTriState.msoFalse, MsoTriState.msoFalse, MsoTriState.msoFalse)
            Try
                activePresentation.SaveAs(potxPath, Microsoft.Office.Interop.PowerPoint.PpSaveAsFileType.ppSaveAsOpenXMLTemplate, MsoTriState.msoTriStateMixed)
                ' Set only after SaveAs succeeds, so a failed save leaves the cache false.
                HasPotx = True
            Finally
                ' Runs after success and failure alike, so the windowless presentation is not left
                ' open in PowerPoint.
                activePresentation.CloseWithoutSaving()
            End Try
        End Sub

        Public Function GetFilePaths() As IList(Of String) Implements ITemplateFileManager.GetFilePaths
            ' Dynamic folders report every .potx match by full path, while other folders return
            ' the single resolved TemplatePath.
            If IsDynamic Then
                Dim thumbnailFolder As New IO.DirectoryInfo(GetTemplatePath(String.Empty))
                Return thumbnailFolder.EnumerateFiles($"*{PotxExtension}").Select(Function(f) f.FullName).ToList
            End If
            Return New String() {TemplatePath}
        End Function

        Public Function GetTemplatePath(fileName As String) As String Implements ITemplateFileManager.GetTemplatePath
            Return Path.Combine(TemplateFolderPath, fileName)
        End Function

    End Class
End Namespace
