Imports System.IO
Imports LorviLin.Common.Enums
Imports LorviLin.Engine.Tools.Office

Namespace Tools.Integrator
    ''' <summary>
    ''' Replaces one colour by another in the active document or in every document of a folder,
    ''' as chosen in ColorReplacerForm. Each host's subclass walks its own documents and hands
    ''' each coloured object to the members below.
    ''' </summary>
    Friend MustInherit Class ColorReplacer
        ''' <summary>
        ''' OLE colours, as Office colour properties hold them.
        ''' </summary>
        Protected ColorToReplace As Integer
        Protected NewColor As Integer
        Protected Replacer As IOfficeColorReplacer

        Protected MustOverride Sub ReplaceColorsInActiveDocument()
        Protected MustOverride Sub ReplaceColorsInFolder(folderPath As String)

        ''' <summary>
        ''' Asks for the two colours and where to replace them, then replaces them there.
        ''' </summary>
        Public Sub LaunchReplace()
            Using form As New ColorReplacerForm()
                If form.ShowDialog() <> DialogResult.OK Then Return
                If form.ApplyTo = ColorReplacerForm.ApplyToOptions.AllDocumentsInFolder Then
                    Using folderDialog As New FolderBrowserDialog()
                        If folderDialog.ShowDialog() <> DialogResult.OK Then Return
                        Replace(form.ColorToReplace, form.NewColor, folderDialog.SelectedPath)
                    End Using
                Else
                    Replace(form.ColorToReplace, form.NewColor, Nothing)
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Replaces the colour in the active document, or in every document of folderPath when
        ''' one is given.
        ''' </summary>
        Friend Sub Replace(colorToReplace As Color, newColor As Color, folderPath As String)
            Me.ColorToReplace = ColorTranslator.ToOle(colorToReplace)
            Me.NewColor = ColorTranslator.ToOle(newColor)
            Replacer = New FormatColorReplacer(Me.ColorToReplace, Me.NewColor)
            If folderPath Is Nothing Then
                ReplaceColorsInActiveDocument()
            Else
                ReplaceColorsInFolder(folderPath)
            End If
        End Sub

        Protected Sub ApplyInColorProperty(objectWithColorProperty As Object)
            Replacer.ApplyInColorProperty(objectWithColorProperty)
        End Sub

        Protected Sub ApplyInForeColorAndBackColorProperties(format As Object)
            Replacer.ApplyInForeColorAndBackColorProperties(format)
        End Sub

        ''' <summary>
        ''' The documents of the host in the folder and its subfolders, Office's temporary owner
        ''' files (~$) left out.
        ''' </summary>
        Protected Shared Function ListAllOfficeDocuments(folderPath As String, appType As OfficeAppType) As List(Of FileInfo)
            Dim extensions As String()
            Select Case appType
                Case OfficeAppType.Word
                    extensions = {".docx", ".docm", ".doc", ".dotx", ".dotm", ".dot"}
                Case OfficeAppType.Excel
                    extensions = {".xlsx", ".xlsm", ".xlsb", ".xls", ".xltx", ".xltm"}
                Case Else
                    extensions = {".pptx", ".pptm", ".ppt", ".potx", ".potm"}
            End Select
            Return New DirectoryInfo(folderPath).GetFiles("*", SearchOption.AllDirectories).
                Where(Function(f) extensions.Contains(f.Extension.ToLowerInvariant()) AndAlso Not f.Name.StartsWith("~$")).ToList()
        End Function
    End Class
End Namespace
