Imports System.Text.RegularExpressions

Namespace PowerpointToolbox.TOCV3.Helper
    Public NotInheritable Class LayoutsRegexPatterns
        Private Sub New()
        End Sub

        ''' <summary>
        ''' The slide number field as a layout's slide number placeholder shows it: "‹#›".
        ''' </summary>
        Public Shared ReadOnly SlideNumberRegex As New Regex("‹#›")
    End Class
End Namespace
