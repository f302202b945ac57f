Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.Tools.Extensions

''' <summary>
''' Helpers for PowerPoint Font objects.
''' </summary>
Public Module PptFontExtensions


    ''' <summary>
    ''' Combines the Bold, Italic and Underline flags into one System.Drawing FontStyle. For
    ''' example, bold and underline give Bold Or Underline, and no flags give Regular. This is
    ''' not marked as an extension, so it is called as a plain module function.
    ''' </summary>
    Public Function GetFontStyle(font As Microsoft.Office.Interop.PowerPoint.Font) As FontStyle
        Dim style = FontStyle.Regular
        If font.Bold.ToBoolean() Then style = style Or FontStyle.Bold
        If font.Italic.ToBoolean() Then style = style Or FontStyle.Italic
        If font.Underline.ToBoolean() Then style = style Or FontStyle.Underline
        Return style
    End Function

    ''' <summary>
    ''' Set the correct name to the body font. "+body" means to use the font defined in the slide master
    ''' </summary>
    ''' <param name="font">The Powerpoint font object</param>
    <Extension()>
    Public Sub SetBodyFont(font As Microsoft.Office.Interop.PowerPoint.Font)
        ' We could use "+body" here since we use it in the OOXML in reality, but as there is a bug in LibreOffice when reading "+body"
        ' This is the only workaround that is working at the moment and it effect its runing in LibreOffice
        font.Name = "+mn-lt"
    End Sub

End Module
