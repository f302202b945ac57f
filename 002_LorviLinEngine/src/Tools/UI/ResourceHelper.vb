Imports System.Windows
Imports System.Windows.Markup

Namespace Tools.UI

    ''' <summary>
    ''' Resource helper allow fetching a resource in a neat manner
    ''' </summary>
    Public Class ResourceHelper

        ''' <summary>
        ''' Returns the resource in the Uri. Default is null
        ''' </summary>
        ''' <param name="resourceDictionaryUri"></param>
        ''' <param name="key"></param>
        ''' <typeparam name="T"></typeparam>
        ''' <returns></returns>
        Public Shared Function GetResource(Of T)(resourceDictionaryUri As String, key As String) As T

            ' The path is relative, and the dictionary is loaded anew on every call.
            Dim uri As New Uri(resourceDictionaryUri, UriKind.Relative)
            Dim resourceDictionary As ResourceDictionary = CType(Application.LoadComponent(uri), ResourceDictionary)
            ' A missing key gives Nothing, hence the default of T. A stored value of another type
            ' throws InvalidCastException.
            Return CType(resourceDictionary(key), T)

        End Function

    End Class

End Namespace
