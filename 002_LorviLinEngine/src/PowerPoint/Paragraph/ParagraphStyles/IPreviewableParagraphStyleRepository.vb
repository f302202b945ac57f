Imports LorviLin.Engine.PowerPoint.Paragraph.ParagraphStyles.Preview

Namespace PowerPoint.Paragraph.ParagraphStyles
''' <summary>
''' Repository of <see cref="PreviewableParagraphStyle"/>
''' </summary>
Public Interface IPreviewableParagraphStyleRepository
    Function GetParagraphStyles() As IEnumerable(Of PreviewableParagraphStyle)

    ''' <summary>
    ''' GetParagraphStyles returns an IEnumerable, which may be lazy; read it again after
    ''' StylesUpdated instead of keeping an earlier result.
    ''' </summary>
    Sub UpdateParagraphStyles()

    ''' <summary>
    ''' Event fired when when the styles have been updated, for example when the font has been changed at LorviLin settings or because the presentation objects have been updated
    ''' </summary>
    Event StylesUpdated()
End Interface
End Namespace
