' Wraps an add-in object, which may be Nothing, behind IExposedMethods. Subclasses hand that
' object to the protected constructor and make their calls through it.
Imports LorviLin.Common
Imports LorviLin.Common.Logging

Namespace CrossAppMarshaling.LorviLinAddinFinder
    Public Class AddinWrapper(Of T As {New, IExposedMethods})
        Implements IExposedMethods
        Private ReadOnly _addin As Object

        ''' <summary>
        ''' With no add-in, this logs an error and returns a new in-process T. T therefore needs a
        ''' parameterless constructor.
        ''' </summary>
        Protected ReadOnly Property ExposedMethods As Object
            Get
                If _addin Is Nothing Then
                    Log.Error("Addin is nothing, will call methods directly in the same process")
                    Return New T()
                Else
                    Return _addin
                End If
            End Get
        End Property

        Protected Sub New(addin As Object)
            _addin = addin
        End Sub

#Region "ILorviLinEngineMainImplementation"

        Public Overridable Function ExposedIsRunningFromTests() As Boolean Implements IExposedMethods.ExposedIsRunningFromTests
            ' Unlike ExposedMethods, this has no in-process fallback, so a missing add-in throws
            ' here. The call on _addin is late-bound and resolved at run time.
            If _addin Is Nothing Then Throw New AddinNotFoundException()
            Return _addin.ExposedIsRunningFromTests()
        End Function


#End Region

    End Class
End Namespace
