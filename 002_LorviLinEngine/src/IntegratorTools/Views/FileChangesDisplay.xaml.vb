' Code-behind for a XAML view that only loads its markup.
Imports System.Windows.Controls

Namespace IntegratorTools.Views
Public Class FileChangesDisplay
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
End Namespace
