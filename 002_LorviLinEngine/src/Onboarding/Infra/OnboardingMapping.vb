' Links one event type to a function that turns such an event into an onboarding.
Imports LorviLin.Common.Event
Imports LorviLin.Engine.Onboarding.Domain.Onboardings

Namespace Onboarding.Infra
Public Class OnboardingMapping(Of TEvent As IEvent)
        Implements IOnboardingMapping

        Private ReadOnly _map As Func(Of TEvent, IOnboarding)

        Public Sub New(map As Func(Of TEvent, IOnboarding))
            _map = map
        End Sub

        ''' <summary>
        ''' Computed from the generic argument, so the mapping can be selected by the runtime type
        ''' of an incoming event.
        ''' </summary>
        Public ReadOnly Property EventType As Type = GetType(TEvent) Implements IOnboardingMapping.EventType

        Public Function Map(e As IEvent) As IOnboarding Implements IOnboardingMapping.Map
            ' The event must be a TEvent; DirectCast throws InvalidCastException for any other
            ' event type.
            Return _map.Invoke(DirectCast(e, TEvent))
        End Function
    End Class
End Namespace
