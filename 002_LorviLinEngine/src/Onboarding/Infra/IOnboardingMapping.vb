' Maps an event of a stated event type to an onboarding.
Imports LorviLin.Common.[Event]
Imports LorviLin.Engine.Onboarding.Domain.Onboardings

Namespace Onboarding.Infra
    Public Interface IOnboardingMapping
        ReadOnly Property EventType As Type
        Function Map(e As IEvent) As IOnboarding
    End Interface
End Namespace
