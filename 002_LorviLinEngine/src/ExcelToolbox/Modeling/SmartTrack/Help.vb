Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Namespace ExcelToolbox.Modeling.SmartTrack
    ''' <summary>
    ''' The SmartTrack help window: the pane's shortcuts from HelpViewModel, one row each.
    ''' </summary>
    Public Class Help
        Inherits Window

        Public Sub New()
            Title = "SmartTrack"
            Width = 640
            SizeToContent = SizeToContent.Height
            WindowStartupLocation = WindowStartupLocation.CenterOwner
            DataContext = New HelpViewModel()

            Dim columns As New GridView()
            For Each propertyName In {NameOf(ShortcutViewModel.Name), NameOf(ShortcutViewModel.Key), NameOf(ShortcutViewModel.Description)}
                columns.Columns.Add(New GridViewColumn With {.DisplayMemberBinding = New Binding(propertyName)})
            Next
            Dim shortcutList As New ListView With {.View = columns}
            shortcutList.SetBinding(ItemsControl.ItemsSourceProperty, NameOf(HelpViewModel.Shortcuts))
            Content = shortcutList
        End Sub
    End Class
End Namespace
