Imports System.IO
Imports System.Runtime.CompilerServices

Namespace Tools.Extensions
    ''' <summary>
    ''' Extensions for <see cref="String"/> values holding file paths.
    ''' </summary>
    Public Module StringPathExtensions

        ''' <summary>
        ''' The path with the suffix before the extension, numbered when that file already exists:
        ''' "C:\Book.xlsx" with "_Prepared" gives "C:\Book_Prepared.xlsx", then
        ''' "C:\Book_Prepared (2).xlsx".
        ''' </summary>
        <Extension>
        Public Function GetSuffixedPathForNewFile(path As String, suffix As String) As String
            Dim folder = IO.Path.GetDirectoryName(path)
            Dim name = IO.Path.GetFileNameWithoutExtension(path) & suffix
            Dim extension = IO.Path.GetExtension(path)
            Dim result = IO.Path.Combine(folder, name & extension)
            Dim number = 2
            While File.Exists(result)
                result = IO.Path.Combine(folder, $"{name} ({number}){extension}")
                number += 1
            End While
            Return result
        End Function

    End Module
End Namespace
