' Turns a PowerPoint Master's custom layouts, shapes and placeholders into Lists, and filters the
' master's shapes down to those that are not placeholders.
Imports Microsoft.Office.Interop.PowerPoint

Namespace Tools.Extensions
    Public Module PptMasterExtensions


        <System.Runtime.CompilerServices.Extension> _
        Public Function LayoutsList(master As Master) As List(Of CustomLayout)
            Dim layouts As New List(Of CustomLayout)
            With master.CustomLayouts
                ' CustomLayouts is indexed from 1, so the loop runs 1 To Count; a Count of 0 gives
                ' an empty list.
                For l As Integer = 1 To .Count
                    layouts.Add(.Item(l))
                Next
            End With
            Return layouts
        End Function

        <System.Runtime.CompilerServices.Extension>
        Public Function ShapesList(slideMaster As Master) As List(Of Shape)
            Return slideMaster.Shapes.ToList
        End Function

        <System.Runtime.CompilerServices.Extension>
        Public Function PlaceholdersList(slideMaster As Master) As List(Of Shape)
            Return slideMaster.Shapes.Placeholders.ToList
        End Function

        <System.Runtime.CompilerServices.Extension>
        Public Function GetNonPlaceholderShapes(slideMaster As Master) As List(Of Shape)
            ' The master is passed to IsPlaceholder along with each shape, and only shapes for
            ' which it returns False are kept.
            Return slideMaster.ShapesList().Where(Function(s) Not s.IsPlaceholder(slideMaster)).ToList
        End Function

    End Module
End Namespace
