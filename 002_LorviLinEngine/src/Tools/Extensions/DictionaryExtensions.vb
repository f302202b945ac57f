Imports System.Runtime.CompilerServices
Namespace Tools.Extensions

    ''' <summary>
    ''' Extensions for <see cref="Dictionary"/> object
    ''' </summary>
    <HideModuleName>
    Public Module DictionaryExtensions

        ''' <summary>
        ''' To the serializable dictionary.
        ''' </summary>
        ''' <typeparam name="TKey">The type of the key.</typeparam>
        ''' <typeparam name="TValue">The type of the value.</typeparam>
        ''' <param name="dict">The dict.</param>
        ''' <returns></returns>
        Public Function ToSerializableDictionary(Of TKey, TValue)(dict As Dictionary(Of TKey, TValue)) As CustomCollections.SerializableDictionary(Of TKey, TValue)
            ' This is not marked as an extension, so it must be called as a plain function.
            Return New CustomCollections.SerializableDictionary(Of TKey, TValue)(dict)
        End Function


        ''' <summary>
        ''' To the case insensitive dictionary.
        ''' </summary>
        ''' <typeparam name="TValue">The type of the value.</typeparam>
        ''' <param name="dict">The dict.</param>
        ''' <returns>The result dictionary</returns>
        <Extension()>
        Public Function ToCaseInsensitiveDictionary(Of TValue)(dict As Dictionary(Of String, TValue)) As Dictionary(Of String, TValue)
            ' Comparison is ordinal and culture-independent. Source keys differing only in case,
            ' such as "Key" and "KEY", make this constructor throw ArgumentException.
            Return New Dictionary(Of String, TValue)(dict, StringComparer.OrdinalIgnoreCase)
        End Function

    End Module
End Namespace
