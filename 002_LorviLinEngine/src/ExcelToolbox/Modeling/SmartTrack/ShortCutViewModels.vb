' View models for the SmartTrack help list. ShortcutViewModel holds a display name, key text and
' description. These are either given directly or looked up by ID in the application's shortcut
' repository, which is resolved through Ninject. HelpViewModel builds a fixed array: seven
' pane-specific entries with literal text, then four entries from the repository.
' LangManager.IsInFrench picks English or French for the literal entries. The repository entries
' keep whatever names and descriptions the repository holds in both branches.
Imports LorviLin.Common.Language

Namespace ExcelToolbox.Modeling.SmartTrack
Public Class ShortcutViewModel
    Public ReadOnly Property Name As String
    Public ReadOnly Property Key As String
    Public ReadOnly Property Description As String
    Public Sub New(ByVal name As String, key As String, description As String)
        Me.Name = name
        Me.Key = key
        Me.Description = description
    End Sub
    Public Sub New(shortcutId As Integer)
        ' Single throws when no shortcut, or more than one, has this ID, so each ID passed here
        ' must match exactly one repository entry.
        Dim i = Tools.NinjectHelpers.NinjectKernel.Get(Of Tools.ShortCuts.ShortCutsRepository).CurrentApplicationShortCuts.ShortCutsList.Single(Function(s) s.ID = shortcutId)
        Me.Name = i.Name
        ' Shows "n/a" unless the shortcut is both active and set, so an unassigned shortcut still
        ' gets a help row.
        Me.Key = If(i.ActiveAndSet, i.KeyWithModifiers, "n/a")
        Me.Description = i.Description
    End Sub
End Class

Public Class HelpViewModel
    ''' <summary>
    ''' Assigned once in the constructor through the auto-property's backing field _Shortcuts, since
    ''' the property has no setter.
    ''' </summary>
    Public ReadOnly Property Shortcuts As IEnumerable(Of ShortcutViewModel)

    Public Sub New()
        ' The language is read only at construction; changing it afterwards does not rebuild the
        ' list.
        If Not LangManager.IsInFrench Then
            _Shortcuts = {
                    New ShortcutViewModel("Display Shortcuts", "?", "Display this help."),
                    New ShortcutViewModel("Navigate", "← ↑ → ↓", "Navigate the formula tree."),
                    New ShortcutViewModel("Focus Current Cell", "Space", "Focus the current cell."),
                    New ShortcutViewModel("Edit Formula", "F2", "Edit the formula of the current cell."),
                    New ShortcutViewModel("Refresh", "F5", "Refresh the formula tree."),
                    New ShortcutViewModel("Close SmartTrack (Current Cell)", "Enter", "Close the SmartTrack pane and focus the current cell."),
                    New ShortcutViewModel("Close SmartTrack (Audited Cell)", "Escape", "Close the SmartTrack pane and go back to the originally audited cell."),
                    New ShortcutViewModel(17),
                    New ShortcutViewModel(20),
                    New ShortcutViewModel(25),
                    New ShortcutViewModel(28)
            }
        Else
            ' Same order and the same four repository IDs as the English branch, with only the
            ' literal texts translated; any change to one branch has to be mirrored in the other
            ' to keep the lists aligned.
            _Shortcuts = {
                    New ShortcutViewModel("Afficher les Raccourcis", "?", "Affiche cette aide."),
                    New ShortcutViewModel("Naviguer", "← ↑ → ↓", "Navigue dans l'arborescence des précédents/dépendants."),
                    New ShortcutViewModel("Sélectionner la Cellule Active", "Espace", "Sélectionne la cellule active."),
                    New ShortcutViewModel("Éditer la Formule", "F2", "Édite la formule de la cellule active."),
                    New ShortcutViewModel("Rafraîchir", "F5", "Rafraîchit l'arborescence des précédents/dépendants."),
                    New ShortcutViewModel("Fermer le SmartTrack (Cellule active)", "Entrée", "Ferme l'onglet SmartTrack et sélectionne la cellule active."),
                    New ShortcutViewModel("Fermer le SmartTrack (Cellule auditée)", "Echap", "Ferme l'onglet SmartTrack et retourne à la cellule auditée."),
                    New ShortcutViewModel(17),
                    New ShortcutViewModel(20),
                    New ShortcutViewModel(25),
                    New ShortcutViewModel(28)
            }
        End If
    End Sub
End Class
End Namespace
