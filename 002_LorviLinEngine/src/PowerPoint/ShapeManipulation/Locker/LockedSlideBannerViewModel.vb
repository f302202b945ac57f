' Exposes a command, for the banner to bind, that unlocks the current slide through
' Engine.PowerPoint.UnlockSlide, with the command's exception handling turned on.
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.ShapeManipulation.Locker
    Public Class LockedSlideBannerViewModel
        Inherits NotifyPropertyChangedBase
        Public ReadOnly Property UnlockCurrentSlideCommand As ICommand = New ActionCommand(Sub(o) UnlockCurrentSlide(), True, "Unlock current slide")

        Private Shared Sub UnlockCurrentSlide()
            Engine.PowerPoint.UnlockSlide()
        End Sub
    End Class
End Namespace
