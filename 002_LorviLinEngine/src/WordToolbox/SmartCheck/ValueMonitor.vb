' Holds a single value and raises ValueChanged with the old and new values whenever a different
' value is assigned; assigning an equal value does nothing.
Namespace WordToolbox.SmartCheck
    ''' <summary>
    ''' Enables monitoring of the value changing
    ''' </summary>
    ''' <typeparam name="T">The Type of the value monitored</typeparam>
    Public Class ValueMonitor(Of T)
        Implements IValueMonitor(Of T)

        Public Event ValueChanged As ValueChangedDelegate(Of T) Implements IValueMonitor(Of T).ValueChanged

        Private _aValue As T = CType(Nothing, T)
        ReadOnly _comparer As System.Collections.Generic.IEqualityComparer(Of T) = Nothing

        Public Sub New(initialValue As T)
            _aValue = initialValue
        End Sub

        ''' <summary>
        ''' The value of the provider
        ''' </summary>
        Property Value As T Implements IValueMonitor(Of T).Value
            Get
                Return _aValue
            End Get
            Set(Value As T)
                Dim isTheSame As Boolean
                ' Equality uses _comparer when one is set, otherwise T's own Equals, so for a
                ' reference type it depends on how that type overrides Equals.
                If _comparer Is Nothing Then
                    isTheSame = _aValue.Equals(Value)
                Else
                    isTheSame = _comparer.Equals(_aValue, Value)
                End If
                If isTheSame Then
                    Return
                End If
                Dim oldValue As T = _aValue
                _aValue = Value
                ' Handlers run synchronously on the thread that assigns Value, after the new value
                ' is stored.
                RaiseEvent ValueChanged(oldValue, _aValue)
            End Set
        End Property
    End Class

End Namespace
