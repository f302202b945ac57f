Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AdminLevelEdition.Components.Helpers
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Scripting
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Tabs
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Information

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels
End Namespace
