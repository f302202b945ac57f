Imports System.Runtime.InteropServices

Namespace Tools
    ''' <summary>
    ''' Lets Office let go of the COM objects the add-in held: released ones at once, the others
    ''' when the collector has run their finalizers.
    ''' </summary>
    Public NotInheritable Class Com
        Private Sub New()
        End Sub

        ''' <summary>Collects twice, so objects freed by the first pass's finalizers go too.</summary>
        Public Shared Sub GarbageCollect()
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Sub

        ''' <summary>Releases each COM object given; Nothing and objects that are not COM objects are passed over.</summary>
        Public Shared Sub Release(ParamArray comObjects As Object())
            For Each comObject In comObjects
                If comObject IsNot Nothing AndAlso Marshal.IsComObject(comObject) Then Marshal.ReleaseComObject(comObject)
            Next
        End Sub
    End Class
End Namespace
