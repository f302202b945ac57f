' Window code-behind that takes a theme manager view model built elsewhere and loads the
' XAML-defined content. It then keeps the model both as a property and as the data context, so
' bindings resolve against it.
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.PathAndNameValidation
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.Tools.UI.UserPrompts.Warnings
Imports LorviLin.Engine.Tools.UI.Validation
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Utils
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Stats.Tracking

Namespace Excel.MiseEnPage.ThemeManager

    ''' <summary>
    ''' Interaction logic for ThemeManagerWindow.xaml
    ''' </summary>
    Partial Public Class ThemeManagerWindow
        Inherits WpfWindow

        Public ReadOnly Property ViewModel As ThemeManagerViewModel

        Public Sub New(model As ThemeManagerViewModel)
            InitializeComponent()
            Me.ViewModel = model
            ' The data context is set after InitializeComponent, so the loaded content's bindings
            ' find the commands and theme list on the model.
            Me.DataContext = model
        End Sub
    End Class

End Namespace
