' Maps each layout's full name to the text of its slide number placeholder, with the slide number
' turned into a {0} format marker. Layouts that have no such placeholder are left out of the
' result.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.Helper
Imports LorviLin.Engine.Tools.Extensions

Public Class LayoutFullNamesToSlideNumberFormatsRetriever
    Private ReadOnly _presentation As Presentation

    Public Sub New(presentation As Presentation)
        _presentation = presentation
    End Sub

    ''' <summary>
    ''' Retrieve for each known layout, it's slide number formats
    ''' </summary>
    ''' <returns> Dictionary(Of layout full names, slide number placeholder text format) </returns>
    Public Function Retrieve() As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        Dim layouts = _presentation.LayoutsList(True)
        For Each oLayout In layouts
            Dim slideNumberPlaceholder = oLayout.GetSlideNumberPlaceholderOrNothing()
            If slideNumberPlaceholder Is Nothing Then
                Continue For
            End If

            Dim initialText = slideNumberPlaceholder.Text()
            ' Every match of SlideNumberRegex becomes {0}, so the stored text can later be filled
            ' with a number through String.Format. Text with no match is stored unchanged.
            Dim formattedText = LayoutsRegexPatterns.SlideNumberRegex _
                                                      .Replace(initialText, "{0}")
            ' Dictionary.Add throws if two layouts report the same full name.
            result.Add(oLayout.FullName(), formattedText)
        Next

        Return result
    End Function
End Class
