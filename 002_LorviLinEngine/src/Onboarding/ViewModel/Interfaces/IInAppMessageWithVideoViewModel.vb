' Extends the in-app message with the address of a video.
Namespace Onboarding.ViewModel.Interfaces
    Public Interface IInAppMessageWithVideoViewModel
        Inherits IInAppMessageViewModel

        ReadOnly Property VideoAddress As Uri
    End Interface
End Namespace
