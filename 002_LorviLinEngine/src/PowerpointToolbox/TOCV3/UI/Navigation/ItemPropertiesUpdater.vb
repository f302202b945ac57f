' Shows, hides and fills the section checkboxes on a TocItemProperties panel from one tree item.
' Update first collapses all three controls. It then either reveals the default message, when
' there is no item or it is not a section, or hands off to UpdateSectionItemProperties to show
' both boxes with the section's flags.
Namespace PowerpointToolbox.TOCV3.UI.Navigation
    Public Class ItemPropertiesUpdater

        Private ReadOnly _properties As TocItemProperties
        Private ReadOnly _item As Tools.UI.CustomTreeView.Item

        Public Sub New(ByVal properties As TocItemProperties, ByVal item As Tools.UI.CustomTreeView.Item)
            _properties = properties
            _item = item
        End Sub

        Public Sub Update()

            ' Collapsing everything first keeps a previously selected item's controls from staying
            ' visible.
            _properties.SectionIsNumberedCheckBox.Visibility = Windows.Visibility.Collapsed
            _properties.SectionIsAppendixCheckBox.Visibility = Windows.Visibility.Collapsed
            _properties.DefaultMessageLabel.Visibility = Windows.Visibility.Collapsed

            If _item Is Nothing Then
                _properties.DefaultMessageLabel.Visibility = Windows.Visibility.Visible
                Return
            End If
            ' A Type of Section is what makes the later cast to Section valid.
            Select Case CType(_item, TocItem).Type
                Case TocItem.TocItemType.Section
                    UpdateSectionItemProperties()
                Case Else
                    _properties.DefaultMessageLabel.Visibility = Windows.Visibility.Visible
            End Select
        End Sub

        Private Sub UpdateSectionItemProperties()
            Dim s As Section = CType(_item, Section)
            _properties.SectionIsNumberedCheckBox.Visibility = Windows.Visibility.Visible
            _properties.SectionIsNumberedCheckBox.IsChecked = s.IsNumbered
            _properties.SectionIsAppendixCheckBox.Visibility = Windows.Visibility.Visible
            _properties.SectionIsAppendixCheckBox.IsChecked = s.IsAppendix
        End Sub
    End Class

End Namespace
