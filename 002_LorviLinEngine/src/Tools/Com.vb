Imports System.Runtime.InteropServices

Namespace Tools
    ''' <summary>
    ''' Lets go of the Office objects the add-in took: Office objects reached through COM stay alive
    ''' (and keep their document open) until their wrappers are released or collected.
    ''' </summary>
    Public Module Com
        ''' <summary>Collects the wrappers nothing holds any more, twice, so finalized ones are freed too.</summary>
        Public Sub GarbageCollect()
            CrossAppMarshaling.GarbageCollection.GarbageCollect()
        End Sub

        ''' <summary>Releases each COM wrapper given; Nothing and objects that are not COM wrappers are skipped.</summary>
        Public Sub Release(ParamArray comObjects As Object())
            For Each comObject In comObjects
                If comObject IsNot Nothing AndAlso Marshal.IsComObject(comObject) Then Marshal.ReleaseComObject(comObject)
            Next
        End Sub
    End Module
End Namespace
