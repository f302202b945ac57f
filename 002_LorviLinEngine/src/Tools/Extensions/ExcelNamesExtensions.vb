' Deletes Excel defined names without letting errors escape. One overload finds a name by key and
' reports success; the other deletes a given Name silently.
Namespace Tools.Extensions
Friend Module ExcelNamesExtensions

    <System.Runtime.CompilerServices.Extension()>
    <DebuggerNonUserCode()>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")>
    Public Function TryDelete(names As Microsoft.Office.Interop.Excel.Names, key As String) As Boolean
        Try
            ' A missing key makes Item throw, which lands in the catch and returns False, as does
            ' a failing Delete.
            Dim name As Microsoft.Office.Interop.Excel.Name = names.Item(key, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
            name.Delete()
        Catch
            Return False
        End Try

        Return True
    End Function

    <System.Runtime.CompilerServices.Extension()>
    <DebuggerNonUserCode()>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")>
    Public Sub TryDelete(name As Microsoft.Office.Interop.Excel.Name)
        Try
            name.Delete()
        Catch
        End Try
    End Sub
End Module
End Namespace
