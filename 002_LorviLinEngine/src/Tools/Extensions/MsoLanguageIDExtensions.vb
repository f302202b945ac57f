Imports Microsoft.Office.Core

Namespace Tools.Extensions
    Public Module MsoLanguageIDExtensions

        ''' <summary>
        ''' Gets the language name without the enumeration prefix.
        ''' </summary>
        ''' <param name="value">The language identifier.</param>
        ''' <returns>The friendly name of the language.</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function FriendlyName(value As MsoLanguageID) As String
            Dim name As String = value.ToString()
            ' Drops the 13-character enum prefix, e.g. "msoLanguageIDFrench" gives "French"; a
            ' shorter name throws.
            Return name.Substring(13, name.Length - 13)
        End Function

    End Module
End Namespace
