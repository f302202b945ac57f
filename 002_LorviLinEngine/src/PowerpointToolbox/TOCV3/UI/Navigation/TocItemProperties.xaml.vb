' Code-behind for the item properties panel. It stores the selected tree item and uses
' ItemPropertiesUpdater to refresh its controls. Checkbox clicks become section events that carry
' the box's new state. UpdateItemProperties must run first, because the click handlers read the
' stored item.
Imports System.Windows
Imports System.Windows.Controls
Imports LorviLin.Engine.Tools.UI.CustomTreeView

Namespace PowerpointToolbox.TOCV3.UI.Navigation
Partial Public Class TocItemProperties
    Inherits UserControl

    'Function that indicates if an event of the pattern "Item change" has been raised
    Public Delegate Sub SectionIsNumberedChangeEventHandler(ByRef sec As Section, ByVal newState As Boolean)
    Public Delegate Sub SectionIsAppendixChangeEventHandler(ByRef sec As Section, ByVal newState As Boolean)

    ''' <summary>
    ''' Stays Nothing until UpdateItemProperties runs, and clicks are ignored until then.
    ''' </summary>
    Private _item As Item = Nothing
    Public Event SectionIsNumberedChange As SectionIsNumberedChangeEventHandler
    Public Event SectionIsAppendixChange As SectionIsAppendixChangeEventHandler

    Public Sub New()
        ' Cet appel est requis par le concepteur.
        InitializeComponent()

    End Sub

    Public Sub UpdateItemProperties(ByVal item As Item)
        _item = item
        Dim itemPropertiesUpdater As New ItemPropertiesUpdater(Me, item)
        itemPropertiesUpdater.Update()
    End Sub

    Private Sub SectionIsNumberedCheckBox_Click(sender As Object, e As RoutedEventArgs)
        ' Only section items raise the event, which keeps the cast to Section below valid.
        If _item Is Nothing OrElse CType(_item, TocItem).Type <> TocItem.TocItemType.Section Then Return
        ' IsChecked is a nullable Boolean, and .Value passes on the state the click produced.
        RaiseEvent SectionIsNumberedChange(CType(_item, Section), SectionIsNumberedCheckBox.IsChecked.Value)
    End Sub

    Private Sub SectionIsAppendixCheckBox_Click(sender As Object, e As RoutedEventArgs)
        If _item Is Nothing OrElse CType(_item, TocItem).Type <> TocItem.TocItemType.Section Then Return
        RaiseEvent SectionIsAppendixChange(CType(_item, Section), SectionIsAppendixCheckBox.IsChecked.Value)
    End Sub
End Class
End Namespace
