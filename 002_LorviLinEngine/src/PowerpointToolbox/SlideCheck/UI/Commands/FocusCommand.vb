Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.PowerPoint.SlideCheck.Adapters
Imports LorviLin.Common.Logging

Namespace PowerpointToolbox.SlideCheck.UI.Commands
    Partial Class FocusCommand
        Inherits ActionCommand

    End Class

End Namespace
