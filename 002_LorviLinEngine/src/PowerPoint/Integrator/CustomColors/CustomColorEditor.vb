Imports System.Collections.ObjectModel
Imports System.IO
Imports DocumentFormat.OpenXml.Packaging
Imports LorviLin.Engine.Tools.Extensions
Imports Drawing = DocumentFormat.OpenXml.Drawing

Namespace PowerPoint.Integrator.CustomColors
    ''' <summary>
    ''' Edits the custom colours of the active presentation's theme: the list is shown for
    ''' editing, and a copy of the presentation is saved where the user chooses, its themes
    ''' holding the edited list.
    ''' </summary>
    Public Class CustomColorEditor

        Public Sub AddCustomColors()
            Dim presentation = Engine.PowerPoint.Application.ActivePresentation
            Dim viewModel As New CustomColorsViewModel(ReadCustomColors(presentation.FullName))
            If New CustomColorWindow(viewModel).SaferShowDialogWithOwner() <> True Then Return
            presentation.SaveCopyAs(viewModel.FileName)
            WriteCustomColors(viewModel.FileName, viewModel.CustomColors)
        End Sub

        ''' <summary>The custom colours of the presentation's main theme; none while it has no file yet.</summary>
        Public Shared Function ReadCustomColors(presentationPath As String) As ObservableCollection(Of CustomColorViewModel)
            Dim colors As New ObservableCollection(Of CustomColorViewModel)
            If Not File.Exists(presentationPath) Then Return colors
            Using document = PresentationDocument.Open(presentationPath, False)
                Dim customColorList = document.PresentationPart?.ThemePart?.Theme?.CustomColorList
                If customColorList Is Nothing Then Return colors
                For Each customColor In customColorList.Elements(Of Drawing.CustomColor)()
                    Dim rgb = customColor.RgbColorModelHex?.Val?.Value
                    If rgb Is Nothing Then Continue For
                    Dim value = Convert.ToInt32(rgb, 16)
                    colors.Add(New CustomColorViewModel With {
                        .ColorName = customColor.Name?.Value,
                        .Red = CByte((value >> 16) And &HFF),
                        .Green = CByte((value >> 8) And &HFF),
                        .Blue = CByte(value And &HFF)})
                Next
            End Using
            Return colors
        End Function

        ''' <summary>Puts the colours, in their order, as the custom colours of every theme of the presentation.</summary>
        Public Shared Sub WriteCustomColors(presentationPath As String, colors As IEnumerable(Of CustomColorViewModel))
            Using document = PresentationDocument.Open(presentationPath, True)
                Dim themes = document.PresentationPart.SlideMasterParts.Select(Function(master) master.ThemePart).
                    Concat({document.PresentationPart.ThemePart}).Where(Function(part) part IsNot Nothing).Distinct()
                For Each themePart In themes
                    Dim customColorList As New Drawing.CustomColorList()
                    For Each color In colors
                        customColorList.Append(New Drawing.CustomColor(New Drawing.RgbColorModelHex With {.Val = $"{color.Red:X2}{color.Green:X2}{color.Blue:X2}"}) With {.Name = color.ColorName})
                    Next
                    themePart.Theme.CustomColorList = customColorList
                    themePart.Theme.Save()
                Next
            End Using
        End Sub
    End Class
End Namespace
