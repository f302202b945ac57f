Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.ShapeManipulation.Locker
    Public Class LockedSlideBannerViewModel
        Inherits NotifyPropertyChangedBase
        ''' <summary>
        ''' No slide is captured here; PowerPoint.UnlockSlide decides which slide to act on when the
        ''' command runs.
        ''' </summary>
        Public ReadOnly Property UnlockCurrentSlideCommand As ICommand = New ActionCommand(AddressOf UnlockCurrentSlide, enabled:=True)

        Private Shared Sub UnlockCurrentSlide()
            PowerPoint.UnlockSlide()
        End Sub
    End Class
End Namespace
