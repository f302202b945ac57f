Imports System.Drawing


Namespace PowerBi.Model

    ''' <summary>
    ''' Realize 348574 : Télécharger un calque après modification de son explorationState <para/>
    ''' cf. power-bi-report-window.tsx
    ''' </summary>
	Public Class VisualUpdateResult
        Implements IDisposable

        ''' <summary>
        ''' Le screenshot du visuel
        ''' </summary>
        Public Property Bitmap() As Bitmap
        ''' <summary>
        ''' Les changements à appliquer
        ''' </summary>
        Public Property StateChanges() As VisualStateChanges

        Public Sub New(bitmap As Bitmap, stateChanges As VisualStateChanges)
            Me.Bitmap = bitmap
            Me.StateChanges = stateChanges
        End Sub

        ''' <summary>
        ''' Disposing the result disposes the screenshot bitmap, so the result owns the image given
        ''' to the constructor and Bitmap must not be used after Dispose.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Bitmap.Dispose()
        End Sub
    End Class

End Namespace
