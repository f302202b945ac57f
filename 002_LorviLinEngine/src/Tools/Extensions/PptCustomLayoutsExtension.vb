' Exposes a COM CustomLayouts collection as a lazy sequence for LINQ. Layouts are read only during
' enumeration, and each enumeration walks the collection again.
Imports Microsoft.Office.Interop.PowerPoint

Namespace Tools.Extensions
    Public Module PptCustomLayoutsExtension

        <System.Runtime.CompilerServices.Extension()>
        Iterator Function ToList(layouts As CustomLayouts) As IEnumerable(Of CustomLayout)
            For Each layout As CustomLayout In layouts
                Yield layout
            Next
        End Function

    End Module

End Namespace
